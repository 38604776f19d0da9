/*
 * Represents a Bluetooth LE device found by scanning. The constructor records the device's
 * address, its string identifier and its type. Two Update overloads then merge the parsed
 * manufacturer data from the two packet kinds. Each packet fills only its own properties, so
 * properties from a packet not yet received keep their defaults (null arrays, zero DeviceType).
 */
namespace belvara
{
    public enum BlePacketType
    {
        /// <summary>
        /// Has no initializer, so as the first member it takes the value 0.
        /// </summary>
        Connectable,
        /// <summary>(0x02) Non connectable undirected advertising (BT V4.0)</summary>
        NonConnectable = 0x02,
        /// <summary>(0x04) Scan Response (BT V4.0)</summary>
        ScanResponse = 0x04,
        /// <summary>(0x06) Discoverable undirected advertising (BT V4.0)</summary>
        Discoverable = 0x06
    }

    public static class DOMBluetoothLEManufacturerInformations
    {
        /// <summary>The company ID, 2 bytes (0x04CF)</summary>
        public const ushort DOM_ManufactorDataCompanyID = 0x04CF;
    }

    public class DOMBluetoothLEDevice : IDOMDevice
    {
        public BgApiDriver.bd_addr BleAddress { get; set; }
        public int BleType { get; set; }
        public string Id { get; set; }
        public byte DeviceType { get; private set; }
        public byte[] SerialNo { get; private set; }
        public byte[] CPUID { get; private set; }
        public byte[] ObjectID { get; private set; }
        public string Name { get; set; }
        public bool IsEnabled { get; private set; }
        public DOMBluetoothLEManufacturerDataScanResponse DOMBluetoothLEManufacturerDataScanResponse { get; private set; }
        public DOMBluetoothLEManufacturerDataConnectableUndirected DOMBluetoothLEManufacturerDataConnectableUndirected { get; private set; }

        /// <summary>
        /// Name and the manufacturer-derived fields are not set here; they are filled later by
        /// Update.
        /// </summary>
        public DOMBluetoothLEDevice(string bleAddress, BgApiDriver.bd_addr adress, int bType)
        {
            Id = bleAddress;
            BleAddress = adress;
            BleType = bType;
        }

        public void Update(DOMBluetoothLEManufacturerDataScanResponse manufacturerDataScanResponse)
        {
            // Only CPUID is copied from a scan response; TransponderGUID stays reachable through
            // the stored object.
            CPUID = manufacturerDataScanResponse.CPUID;
            DOMBluetoothLEManufacturerDataScanResponse = manufacturerDataScanResponse;
        }

        public void Update(DOMBluetoothLEManufacturerDataConnectableUndirected manufacturerDataConnectableUndirected)
        {
            // DeviceType is always a one-byte array, whether default or filled, so index 0 is in
            // range.
            DeviceType = manufacturerDataConnectableUndirected.DeviceType[0];
            SerialNo = manufacturerDataConnectableUndirected.SerialNo;
            ObjectID = manufacturerDataConnectableUndirected.ObjectID;
            DOMBluetoothLEManufacturerDataConnectableUndirected = manufacturerDataConnectableUndirected;
        }
    }
}
