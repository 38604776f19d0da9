/*
 * Drives a BLE USB dongle through the BgApi base class to exchange request and reply byte blocks
 * with a nearby device that advertises manufacturer data with the value 1231. Setting Output is
 * the entry point. When not connected, it scans with FindDevices, connects to the device that scan
 * returns, discovers attribute handles and enables notifications. It then writes the data in
 * 20-byte parts to the collector characteristic and waits for an acknowledgement. The device
 * answers in numbered notification packets on the sensor characteristic, which HandleSensorData
 * collects into receivePacketsData; the merged reply is read once through Input. The ble_evt_*
 * overrides fill shared fields and signal the reset events that the blocking methods wait on, each
 * wait lengthened by testTimeoutoffset.
 */
using System;
using BgApiDriver;
using System.IO.Ports;
using System.Threading;
using System.Collections.Generic;
using System.Diagnostics;
using System.Management;
using System.Linq;

namespace belvara
{
    /// <summary>
    /// Events from the dongle reach this class through the overridden ble_evt_* callbacks, while
    /// requests go out through the inherited ble_cmd_* methods, whose returned structures carry a
    /// result code; the wait handles below let the calling method block until the matching callback
    /// signals.
    /// </summary>
    public class DOMBleDongle : BgApi
    {
        // All testet devices supporting this UUID as primary service for dom tunneling service.
        private static byte[] PrimaryServiceUuid = { 0x00, 0x28 };
        // Collector Characteristic UUID. We have to write in this carachteristic.
        private static byte[] CollectorCharacteristicUuid = { 0xcf, 0x05, 0x89, 0x4c, 0x26, 0x33, 0x4d, 0x1c, 0x90, 0x3B, 0xB6, 0x29, 0x35, 0xf7, 0x8f, 0x84 };
        // Sensor Characteristic UUID. We have to read from this characteristic.
        private static byte[] SensorCharacteristicUuid = { 0x67, 0xc8, 0xf7, 0xda, 0x28, 0xa8, 0x44, 0x47, 0x88, 0xfe, 0x9b, 0x83, 0x05, 0x86, 0xf0, 0x4b };
        // Value written into the client characteristic configuration to enable notifications.
        private static byte[] ClientCharacteristicConfigurationNotify = { 0x01, 0x00 };
        // Client Characteristic Configuration UUID.
        private static byte[] ClientCharacteristicConfigurationUuid = { 0x29, 0x02 };

        /// <summary>
        /// Milliseconds added to every timed wait in this class (connect, procedures,
        /// acknowledgement, reply, disconnect); 0 unless SetTimeoutOffset changes it.
        /// </summary>
        private int testTimeoutoffset = 0;

        /// <summary>
        /// Merged reply of the last exchange; the Output setter empties it before sending and fills
        /// it after waiting, and Input hands out a copy and empties it again.
        /// </summary>
        private byte[] inputValue;
        /// <summary>
        /// Copy of the last block given to Output; Send works on this copy, so changing the
        /// caller's array afterwards does not change what is sent.
        /// </summary>
        private byte[] outputValue;

        // The Connection Handle when a connection is opend. Else its -1
        private int ConnectionHandle = -1;
        // The found characteristic for the collector. We have to write in here.
        private int CharacteristicCollectorHandle = -1;
        // The foundon characteristic for the sensor. We have to read from here.
        private int CharacteristicSensorHandle = -1;

        // Available, after Retrieved Data. ConnectorHandle, Characteristic Handle, UUID.
        private List<DOMBleDongleAttributeCientInformation> AttributeCientInformations 
            = new List<DOMBleDongleAttributeCientInformation>();

        // Needed for Communication with the device. We can not receive the Response in 1 Package.
        // 20Byte is the max package size the dongle can handle. The device split the response-
        // data into multiple 20Byte packages and sends that to the bluetooth stick.
        private byte[][] receivePacketsData = new byte[0][];

        // When the connection is established. notify
        private AutoResetEvent ConnectEvent = new AutoResetEvent(false);
        // When The Procedure is completed. notify
        private AutoResetEvent ProcedureCompleteEvent = new AutoResetEvent(false);
        // When we have received Packet is complete. notify
        private ManualResetEvent ReceiveAcknowledgementEvent = new ManualResetEvent(false);
        // When sucessfully disconnect. notify
        private AutoResetEvent DisconnectEvent = new AutoResetEvent(false);

        // When a response is completly received, notify!
        private ManualResetEvent ResponseReceivedCompleteEvent = new ManualResetEvent(false);

        // Saves the description of the device.
        public Dictionary<string, DOMBluetoothLEDevice> test = new Dictionary<string, DOMBluetoothLEDevice>();

        // The device with whom we are conneced!
        private DOMBluetoothLEDevice ConnectedDevice;

        // Needed for Communication with the device. Inform if we have the first bluetooth packet.
        private bool firstPacket = false;
        // Needed for Communication with the device. Inform if we have the last bluetooth packet.
        private bool lastPacket = false;
        // Needed for Communication with the device. Inform if the receveidPacket-Array is complete.
        private bool receivePacketsComplete = false;

        /// only for testing
        private int NumTimerCalls { get; set; }
        /// <summary>
        /// Set true by every connection status event and false by the matching disconnected event
        /// or by Disconnect; Send uses it to decide whether to scan and connect first, and
        /// attribute value notifications are dropped while it is false.
        /// </summary>
        private bool DeviceIsConnected { get; set; }
        /// only for testing

        private static DOMBleDongle domBleDongle = null;

        /// <summary>
        /// Passes the port name to BgApi and keeps it in ComPort; because it also writes the static
        /// field, the newest instance is what GetDOMBleDongleInstance returns afterwards.
        /// </summary>
        public DOMBleDongle(string comPort) : base(comPort)
        {
            ComPort = comPort;

            // no usefull logging, tracing when device is not connected --> no work without device
            domBleDongle = this;
        }

        /// <summary>
        /// Creates the dongle only once and only when a matching USB device is present; later calls
        /// return the stored instance and ignore wantedComPort. Example: openable ports COM3 and
        /// COM5 with wantedComPort COM5 picks COM5, while an empty or unlisted wantedComPort picks
        /// COM3, the first listed. Returns null when no dongle or no openable port was found.
        /// </summary>
        public static DOMBleDongle GetDOMBleDongleInstance(string wantedComPort = "")
        {
            if (domBleDongle == null && BLEDongleExist())
            {
                // COM0 serves as the marker for "no port chosen" that the check below tests before
                // an instance is created.
                string comPort = "COM0";

                List<string> hardwarePorts = BLEDongleGetSerialPorts();

                if (hardwarePorts.Contains(wantedComPort))
                {
                    comPort = wantedComPort;
                }
                else if (hardwarePorts.Count > 0)
                {
                    comPort = hardwarePorts[0];
                }

                if (comPort != "COM0")
                {
                    domBleDongle = new DOMBleDongle(comPort);
                }
            }

            return domBleDongle;
        }

        /// <summary>
        /// Scans for about 150 ms and returns one device whose advertising carried the matching
        /// manufacturer value, or null when none was seen or ending the scan failed. Any current
        /// connection is dropped first, since scanning runs while ProcessScanResponse fills the
        /// test dictionary.
        /// </summary>
        public DOMBluetoothLEDevice FindDevices()
        {
            Int32 interval = 180;
            Int32 window = 180;
            Int32 mode = 1;
            Int32 duration = 0;
            DOMBluetoothLEDevice firstRandomDevice = null;

            if (DeviceIsConnected)
            {
                Disconnect();
            }
            // Replaced rather than cleared, so only devices seen in this scan are considered and
            // an earlier reference to the old dictionary keeps its own entries.
            test = new Dictionary<string, DOMBluetoothLEDevice>();

            // Stops a procedure that may still be running on the dongle before the new scan
            // parameters and discover command are sent.
            ble_cmd_gap_end_procedure();

            ble_cmd_connection_get_status(0);
            ble_cmd_gap_set_scan_parameters(interval, window, mode);

            ble_cmd_gap_discover(1);

            // Fifteen sleeps of 10 ms give the scan about 150 ms to collect advertising and scan
            // response packets.
            for (int i = 0; i < 15; i++)
            {
                Thread.Sleep(10);
            }
            // Only when the dongle reports result 0 for stopping the scan are the collected
            // devices logged and one returned.
            BgApiEventResponse scanEndResponse = ble_cmd_gap_end_procedure();
            if (scanEndResponse.result == 0)
            {
                // duration starts at 0, so it ends up equal to the number of devices recorded.
                duration = duration + test.Count;
                if (duration > 0)
                {
                    // A further pause of about 250 ms before the dictionary is read and logged.
                    for (int i = 0; i < 25; i++)
                    {
                        Thread.Sleep(10);
                    }

                    DOMBleHelper.LoggerLog(string.Format("Found {0}", test.Count));
                    // Either part can be null for a device when only one of the two packet kinds
                    // was seen from its address, so each part is checked before its fields are
                    // logged.
                    foreach (KeyValuePair<string, DOMBluetoothLEDevice> entry in test)
                    {
                        DOMBleHelper.LoggerLog("###################################################");

                        DOMBleHelper.LoggerLog("findDevices - BLE Address: " + entry.Key + " ");

                        if (entry.Value.DOMBluetoothLEManufacturerDataConnectableUndirected != null)
                        {
                            DOMBleHelper.LoggerLog("findDevices - DeviceType.SerialNumber: " + BitConverter.ToString(
                                entry.Value.DOMBluetoothLEManufacturerDataConnectableUndirected.DeviceType) + "."
                                + BitConverter.ToString(entry.Value.DOMBluetoothLEManufacturerDataConnectableUndirected.SerialNo) + " ");

                            DOMBleHelper.LoggerLog("findDevices - ObjectID: " + BitConverter.ToString(
                                entry.Value.DOMBluetoothLEManufacturerDataConnectableUndirected.ObjectID) + " ");

                            DOMBleHelper.LoggerLog("findDevices - DOMTunnelServiceVersion: " + BitConverter.ToString(
                                entry.Value.DOMBluetoothLEManufacturerDataConnectableUndirected.DOMTunnelServiceVersion) + " ");
                        }
                        else
                        {
                            DOMBleHelper.LoggerLog("findDevices - DOMBluetoothLEManufacturerDataConnectableUndirected is NULL");
                        }

                        if (entry.Value.DOMBluetoothLEManufacturerDataScanResponse != null)
                        {
                            DOMBleHelper.LoggerLog("findDevices - CPUID: " + BitConverter.ToString(
                                entry.Value.DOMBluetoothLEManufacturerDataScanResponse.CPUID) + " ");

                            DOMBleHelper.LoggerLog("findDevices - TransponderGUID: " + BitConverter.ToString(
                                entry.Value.DOMBluetoothLEManufacturerDataScanResponse.TransponderGUID) + " ");
                        }
                        else
                        {
                            DOMBleHelper.LoggerLog("findDevices - DOMBluetoothLEManufacturerDataScanResponse is NULL");
                        }
                        DOMBleHelper.LoggerLog("###################################################");

                        // The first entry in the dictionary's enumeration order is returned; the
                        // others are only logged.
                        if (firstRandomDevice == null)
                        {
                            firstRandomDevice = entry.Value;
                        }
                    }
                }
                else
                {
                    DOMBleHelper.LoggerLog("No device found");
                }

            }

            return firstRandomDevice;
        }

        #region Public/private Properties
        public string ComPort { get; set; }

        public string Settings { get; set; }

        public bool PortOpen { get; set; }

        /// <summary>
        /// Length of the reply still waiting to be read through Input; 0 before any exchange and
        /// after Input has been read.
        /// </summary>
        public int InBufferCount { get { if (inputValue != null) { return inputValue.Length; } else { return 0; } } }

        /// <summary>
        /// Reading consumes the reply: a copy is returned and the stored buffer is replaced by an
        /// empty one, so a second read gives zero bytes.
        /// </summary>
        public byte[] Input
        {

            get
            {
                byte[] buffer = new byte[inputValue.Length];
                Buffer.BlockCopy(inputValue, 0, buffer, 0, buffer.Length);
                inputValue = new byte[0];
                return buffer;
            }
        }

        /// <summary>
        /// Setting this property performs a whole blocking exchange: connect if needed, send the
        /// bytes, wait up to 2050 ms plus the offset for the reply, and store it for Input.
        /// Exceptions from connecting or discovery are caught and logged here, and any failed send
        /// ends with Disconnect so the next call starts with a new scan.
        /// </summary>
        public byte[] Output
        {
            set
            {
                Stopwatch stopWatch = new Stopwatch();
                stopWatch.Start();

                outputValue = new byte[value.Length];

                Buffer.BlockCopy(value, 0, outputValue, 0, value.Length);

                bool SendSuccess = false;

                try
                {
                    DOMBleHelper.LoggerLog("++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++");

                    string BleData = BitConverter.ToString(outputValue);
                    DOMBleHelper.LoggerLog("Output set to " + BleData);

                    // Clears the previous reply and packet slots and resets the completion event
                    // before sending, so nothing left from an earlier exchange is taken as this
                    // reply.
                    inputValue = new byte[0];
                    receivePacketsData = new byte[0][];
                    ResponseReceivedCompleteEvent.Reset();

                    SendSuccess = Send(outputValue);

                    stopWatch.Stop();
                    DOMBleHelper.TracerLog(string.Format("Output send need {0}", stopWatch.ElapsedMilliseconds));
                    stopWatch.Reset();
                    stopWatch.Start();

                    if (SendSuccess)
                    {
                        // Blocks until HandleSensorData signals the last packet or an empty reply,
                        // or until the time runs out; on a signal the device is also answered with
                        // 0x0F or 0xF0.
                        WaitForResponseFromDevice(2050);
                        // Concatenates payloads in packet-number order; after an empty 00 00 reply
                        // the slot array is still the empty one set above, so the result is zero
                        // bytes.
                        inputValue = DOMBleHelper.MergeByteArraysToByteArray(receivePacketsData);

                        stopWatch.Stop();
                        DOMBleHelper.TracerLog(string.Format("Output send response need {0}", stopWatch.ElapsedMilliseconds));
                        stopWatch.Reset();

                        DOMBleHelper.LoggerLog(string.Format("Received Packets: {0}", receivePacketsData.Length));

                        string ReceivedBleData = BitConverter.ToString(inputValue);
                        DOMBleHelper.LoggerLog("Received data: " + ReceivedBleData);
                    }

                }
                catch (Exception e)
                {
                    DOMBleHelper.LoggerLog("ERROR: " + e.Message);
                }

                DOMBleHelper.LoggerLog(string.Format("Device Send()  = {0}", SendSuccess));
                DOMBleHelper.LoggerLog("++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++");

                // Covers both a false Send and an exception, because SendSuccess only becomes true
                // through a successful Send.
                if (!SendSuccess)
                {
                    Disconnect();
                }
            }
        }
        #endregion

        /// <summary>
        /// Counts soft timer events from the dongle in NumTimerCalls.
        /// </summary>
        protected override void ble_evt_hardware_soft_timer(ble_msg_hardware_soft_timer_evt_t arg)
        {
            NumTimerCalls++;
        }

        /// <summary>
        /// Forwarded to ProcessScanResponse, which also runs the base handler before its own
        /// parsing.
        /// </summary>
        protected override void ble_evt_gap_scan_response(ble_msg_gap_scan_response_evt_t arg)
        {
            ProcessScanResponse(arg);
        }

        protected override void ble_evt_connection_status(ble_msg_connection_status_evt_t arg)
        {
            ProcessConnectionStatus(arg);
        }

        protected override void ble_evt_connection_disconnected(ble_msg_connection_disconnected_evt_t arg)
        {
            ProcessConnectionDisconnected(arg);
        }

        /// <summary>
        /// Routes notifications by attribute handle: data on the collector handle is treated as an
        /// acknowledgement, data on the sensor handle as part of the reply, and values for other
        /// handles are dropped.
        /// </summary>
        protected override void ble_evt_attclient_attribute_value(ble_msg_attclient_attribute_value_evt_t arg)
        {
            if (!DeviceIsConnected)
            {
                DOMBleHelper.LoggerLog("Ignored Event, because currently not connected.");
                return;
            }

            if (arg.atthandle == CharacteristicCollectorHandle)
            {
                HandleCollectorData(arg.value);
            }
            else if (arg.atthandle == CharacteristicSensorHandle)
            {
                HandleSensorData(arg.value);
            }
        }

        /// <summary>
        /// Signals ProcedureCompleteEvent, the one auto-reset event shared by service discovery,
        /// attribute discovery and notification setup; these run one after another, each waiting
        /// for its completion before the next command goes out.
        /// </summary>
        protected override void ble_evt_attclient_procedure_completed(ble_msg_attclient_procedure_completed_evt_t arg)
        {
            this.ProcedureCompleteEvent.Set();
        }

        /// <summary>
        /// Called once per attribute during FindAttributeHandles; the UUID is reversed in place
        /// before it is stored, and the UUID comparisons in ConnectDomTunnelingService and
        /// SearchClientCharactaristicConfiguration run against these reversed values in list order.
        /// </summary>
        protected override void ble_evt_attclient_find_information_found(ble_msg_attclient_find_information_found_evt_t arg)
        {
            Array.Reverse(arg.uuid);

            var AttributeCientInformation = new DOMBleDongleAttributeCientInformation()
            {
                UUID = arg.uuid,
                CharacteristicHandle = arg.chrhandle,
                ConnectionHandle = arg.connection
            };

            this.AttributeCientInformations.Add(AttributeCientInformation);
        }

        /// <summary>
        /// Only a notification whose first byte is 0x0F releases WaitForReceiveAcknowledgement;
        /// other values, null and empty arrays are logged and ignored.
        /// </summary>
        private void HandleCollectorData(byte[] value)
        {
            // Eingehende Response auswerten!
            DOMBleHelper.LoggerLog(string.Format("Collector Packet Collected."));

            if (value != null && value.Length > 0 && value[0] == 0x0F)
            {
                // Referenz in dongles.ini, error table
                this.ReceiveAcknowledgementEvent.Set();
            }
        }

        /// <summary>
        /// Each sensor packet starts with a two-byte header, its 1-based number and the total
        /// count, followed by payload. Example: a reply in three packets arrives as 01 03 .., 02 03
        /// .., 03 03 ..; the first allocates three slots, each payload goes to slot number minus
        /// one, and 03 03 marks the last, after which completeness is checked and
        /// ResponseReceivedCompleteEvent is set.
        /// </summary>
        private void HandleSensorData(byte[] value)
        {
            DOMBleHelper.LoggerLog("Antwort vom CharacteristicSensorHandle empfangen!");

            // Packets shorter than the header cannot be placed and are dropped without signalling,
            // so the waiter keeps waiting.
            if (value == null || value.Length < 2)
            {
                DOMBleHelper.LoggerLog("Sensor Packet without header ignored.");
                return;
            }

            DOMBleHelper.LoggerLog(string.Format("Sensor Packet Collected. " + BitConverter.ToString(value)));

            // only empty package received
            if (value[0] == 0 && value[1] == 0)
            {
                // A header of 00 00 means the device has no data: the reply counts as complete and
                // the slot array keeps whatever the Output setter left in it.
                receivePacketsComplete = true;
                ResponseReceivedCompleteEvent.Set();
                return;
            }

            // Payload without the header; a two-byte packet with a non-zero header yields an empty
            // payload, which CheckBlePacketsComplete later counts as missing.
            var receivedData = new byte[value.Length - 2];
            Buffer.BlockCopy(value, 2, receivedData, 0, receivedData.Length);

            firstPacket = value[0] == 0x01;
            lastPacket = value[0] == value[1];

            // Erstes Packet
            if (firstPacket)
            {
                // Only packet 1 sizes the slot array, using its count byte; the count byte of
                // later packets is not used for sizing.
                receivePacketsData = new byte[value[1]][];
                receivePacketsComplete = false;
            }

            // Packets of an exchange that never delivered packet 1 fall outside the empty array
            // set by the Output setter and are dropped, as are numbers above the count, such as
            // packet 4 after packet 1 announced 3, and packet 0 with a non-zero count.
            int packetIndex = value[0] - 1;
            if (packetIndex < 0 || packetIndex >= receivePacketsData.Length)
            {
                DOMBleHelper.LoggerLog(string.Format("Sensor Packet number {0} outside of {1} expected packets ignored.",
                    value[0], receivePacketsData.Length));
                return;
            }

            receivePacketsData[packetIndex] = receivedData;
            DOMBleHelper.LoggerLog(string.Format(string.Format("Packet is first = {0} Packet is last = {1} packets count = {2}",
                firstPacket, lastPacket, value[1])));

            // Only the packet whose number equals the count ends the wait; if it arrives before a
            // middle packet, that slot is still null, completeness is false and
            // WaitForResponseFromDevice answers 0xF0.
            if (lastPacket)
            {
                receivePacketsComplete = DOMBleHelper.CheckBlePacketsComplete(receivePacketsData);
                ResponseReceivedCompleteEvent.Set();
            }
        }

        /// <summary>
        /// Records devices that carry the manufacturer value 1231 in one of two packet kinds, keyed
        /// by the sender address as dash-separated hex such as AA-BB-CC-DD-EE-FF. The value is read
        /// in host byte order from bytes 11 and 12 of a connectable undirected advertisement or
        /// bytes 7 and 8 of a scan response, and the manufacturer fields are parsed from byte 13 or
        /// byte 9 onward.
        /// </summary>
        private void ProcessScanResponse(ble_msg_gap_scan_response_evt_t arg)
        {
            base.ble_evt_gap_scan_response(arg);

            string deviceKey = BitConverter.ToString(arg.sender.Address);

            BlePacketType blePacketType = (BlePacketType)arg.packet_type;

            // The length checks make sure the two bytes read at offset 11, or at 7 below, exist.
            if (blePacketType == BlePacketType.ConnectableUndirected && arg.data.Length > 12)
            {
                // Meine Firma ist 0x04cf
                if (BitConverter.ToUInt16(DOMBleHelper.GetPartOfArray(arg.data, 11, 2), 0) == 1231)
                {
                    DOMBluetoothLEManufacturerDataConnectableUndirected data
                        = new DOMBluetoothLEManufacturerDataConnectableUndirected();
                    data.FillFrom(DOMBleHelper.GetPartOfArray(arg.data, 13));

                    // A device entry is created on its first packet of either kind, so both packet
                    // kinds from the same address update one entry.
                    if (!test.ContainsKey(deviceKey))
                    {
                        DOMBluetoothLEDevice greatUglyNewDevice = new DOMBluetoothLEDevice(deviceKey, arg.sender, arg.address_type);
                        test.Add(deviceKey, greatUglyNewDevice);
                    }

                    test[deviceKey].Update(data);
                }
            }
            else if ((blePacketType == BlePacketType.ScanResponse && arg.data.Length > 8))
            {
                if (BitConverter.ToUInt16(DOMBleHelper.GetPartOfArray(arg.data, 7, 2), 0) == 1231)
                {
                    DOMBluetoothLEManufacturerDataScanResponse manufacturerDataScanResponse
                        = new DOMBluetoothLEManufacturerDataScanResponse();

                    manufacturerDataScanResponse.FillFrom(DOMBleHelper.GetPartOfArray(arg.data, 9));

                    if (!test.ContainsKey(deviceKey))
                    {
                        DOMBluetoothLEDevice greatUglyNewDevice = new DOMBluetoothLEDevice(deviceKey, arg.sender, arg.address_type);
                        test.Add(deviceKey, greatUglyNewDevice);
                    }

                    test[deviceKey].Update(manufacturerDataScanResponse);
                }
            }
        }

        /// <summary>
        /// Every connection status event is taken as a live connection: it stores the handle, marks
        /// the device connected and releases the wait in Connect.
        /// </summary>
        private void ProcessConnectionStatus(ble_msg_connection_status_evt_t arg)
        {
            ConnectionHandle = arg.connection;
            DeviceIsConnected = true;
            ConnectEvent.Set();
        }

        /// <summary>
        /// State is only cleared when the event is for the current connection handle; that resets
        /// both characteristic handles, the connected device and DeviceIsConnected and releases the
        /// wait in Disconnect.
        /// </summary>
        private void ProcessConnectionDisconnected(ble_msg_connection_disconnected_evt_t arg)
        {
            DOMBleHelper.LoggerLog(string.Format("Connection: {0}", arg.connection));

            if (arg.reason == 0)
            {
                DOMBleHelper.LoggerLog(string.Format("Disconnected by local user."));
            }
            else
            {
                DOMBleHelper.LoggerLog(string.Format("Disconnected with Reason {0}", arg.reason));
            }

            if (arg.connection == ConnectionHandle)
            {
                ConnectionHandle = -1;
                DeviceIsConnected = false;
                DisconnectEvent.Set();
                CharacteristicCollectorHandle = -1;
                CharacteristicSensorHandle = -1;
                ConnectedDevice = null;
            }
        }

        // http://stackoverflow.com/questions/723148/how-to-find-port-on-which-bluegiga-bluetooth-le-112-is-connected
        private static bool BLEDongleExist()
        {
            // Counts the Plug and Play entities whose device ID matches the USB pattern in the
            // query; true when at least one is present, whether or not its serial port can be
            // opened.
            int dev_count = 0;

            ManagementObjectCollection win32_PnPEntities;
            string query = @"SELECT * FROM Win32_PnPEntity where DeviceID Like ""USB\\VID_2458&PID_0001%""";

            using (var searcher = new ManagementObjectSearcher(query))
            {
                win32_PnPEntities = searcher.Get();
            }

            foreach (var device in win32_PnPEntities)
            {
                dev_count++;
            }

            win32_PnPEntities.Dispose();

            return dev_count > 0;
        }

        // http://stackoverflow.com/questions/723148/how-to-find-port-on-which-bluegiga-bluetooth-le-112-is-connected
        public static List<string> BLEDongleGetSerialPorts()
        {
            // Lists the serial ports whose WMI description starts with the prefix checked below,
            // keeping only those that can be opened at this moment. The LIKE "%" filter matches
            // every serial port, so the description prefix does the selecting; a port that fails
            // Open is left out with only a log entry.
            List<string> serialPortsWin32SerialPort = new List<string>();

            string query = @"SELECT * FROM Win32_SerialPort where Description Like ""%""";
            using (var searcher = new ManagementObjectSearcher(query))
            using (ManagementObjectCollection win32_PnPEntities = searcher.Get())
            {
                foreach (ManagementObject device in win32_PnPEntities)
                {
                    foreach (PropertyData prpData in device.Properties)
                    {
                        if (prpData.Name.ToString() == "Description")
                        {
                            if (prpData.Value.ToString().StartsWith("Bluegiga Bluetooth"))
                            {
                                foreach (PropertyData prpDataII in device.Properties)
                                {
                                    if (prpDataII.Name.ToString() == "DeviceID")
                                    {
                                        // Bin mir nicht sicher ob das elegant ist, aber das öffnen des ports überprüft ob er auch wirklich zur
                                        // Verfügung steht. hintergrund ist, dass der Port geöffnet sein könnte und anders nicht ein lesenden
                                        // Zugriff garantiert werden kann.
                                        try
                                        {
                                            SerialPort serialPort = new SerialPort
                                            {
                                                PortName = prpDataII.Value.ToString()
                                            };
                                            serialPort.Open();
                                            serialPortsWin32SerialPort.Add(prpDataII.Value.ToString());
                                            serialPort.Close();
                                        }
                                        catch (Exception)
                                        {
                                            DOMBleHelper.LoggerLog("COM Port " + prpDataII.Value.ToString() + " can not open");
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            
            return serialPortsWin32SerialPort;
        }

        /// <summary>
        /// Makes up to ten attempts. A Connect that times out throws TimeoutException, which is
        /// caught and retried, and a connection is accepted once DeviceIsConnected is true 100 ms
        /// after Connect returns. After ten failures the TimeoutException propagates through
        /// ConnectDomTunnelingService and Send to the catch in the Output setter.
        /// </summary>
        private int ConnectBleDevice(DOMBluetoothLEDevice device)
        {
            for (int i = 0; i < 10; i++)
            {
                try
                {
                    int connected = Connect(device);
                    Thread.Sleep(100);
                    if (DeviceIsConnected)
                    {
                        return connected;
                    }
                }
                catch (TimeoutException exception)
                {
                    DOMBleHelper.LoggerLog(string.Format("Catched Timeout Exception. Retrying. {0}", exception));
                }

                DOMBleHelper.LoggerLog(string.Format("Retry to connect Number {0}", (i + 1)));
            }
            throw new TimeoutException("ConnectToDevice tried several times to connect, but timed out.");
        }

        /// <summary>
        /// Resets ConnectEvent first so only a status event raised after this request ends the
        /// wait, and returns the handle stored by ProcessConnectionStatus.
        /// </summary>
        private int Connect(DOMBluetoothLEDevice device)
        {
            ConnectEvent.Reset();


            Int32 interval = 6; // (7.5msec, hex 0x06) / 1.25msec, value in Hex 0x06  (Original 200)
            Int32 timeout = 3200; // (32 seconds) / 10msec, value in Hex 0xc80 (Original 300)
                                  // Im 2014er: 500 (5 sekunden)

            BleAddress address = device.BleAddress;
            BgApi.ble_msg_gap_connect_direct_rsp_t dongleResult = ble_cmd_gap_connect_direct(
              address,
              device.BleType,
              interval, // Is Hardcoded into the device Firmware
              timeout,
              1000, // Is Hardcoded into the device Firmware
              5); // Is Hardcoded into the device Firmware

            DOMBleHelper.LoggerLog(string.Format("Connect Result: {0}", dongleResult.result));
            Int32 connectionHandle = dongleResult.connection_handle;

            // Throws TimeoutException when no connection status event arrives within 820 ms plus
            // the offset; a failing command result is only logged above.
            if (!ConnectEvent.WaitOne(820 + testTimeoutoffset))
            {
                throw new TimeoutException(string.Format("The maximum wait time of {0} has run out.", (820 + testTimeoutoffset)));
            }

            return ConnectionHandle;
        }

        /// <summary>
        /// Issues a primary service read over the full handle range and blocks until the procedure
        /// completes, throwing TimeoutException after 800 ms plus the offset; the method keeps no
        /// results and serves only as the step that has to finish before attribute discovery.
        /// </summary>
        private void FindServiceInformations(int connection)
        {
            BgApi.ble_msg_attclient_read_by_group_type_rsp_t dongleResult = base.ble_cmd_attclient_read_by_group_type(
                connection,
                1,
                0xFFFF, // Note: f-characteristic = 0, l-characteristic = ffff,
                PrimaryServiceUuid);

            DOMBleHelper.LoggerLog(string.Format("RESULT: {0}", dongleResult.result));

            // Fahrlässig 500, da nicht genau bestimmt werden kann wie lange der Process hierrfür dauert, 5 setzen von wert 410
            if (!ProcedureCompleteEvent.WaitOne(800 + testTimeoutoffset))
            {
                throw new TimeoutException(string.Format("The maximum wait time of {0} has run out.", (800 + testTimeoutoffset)));
            }
        }

        /// <summary>
        /// Rebuilds AttributeCientInformations: the list is cleared, the dongle reports every
        /// attribute from handle 1 to 65535 through ble_evt_attclient_find_information_found, and
        /// the method returns once the procedure completes. It returns true or throws
        /// TimeoutException after 800 ms plus the offset.
        /// </summary>
        private bool FindAttributeHandles(int connection)
        {
            AttributeCientInformations.Clear();

            Int32 fCharacteristic = 1; // Start CharackterisitcHandle
            Int32 lCharacteristic = 65535; // End CharacteristicHandle

            base.ble_cmd_attclient_find_information(connection, fCharacteristic, lCharacteristic);

            // Fahrlässig 500, da nicht genau bestimmt werden kann wie lange der Process hierrfür dauert, 5 setzen von wert 410
            if (!ProcedureCompleteEvent.WaitOne(800 + testTimeoutoffset))
            {
                throw new TimeoutException(string.Format("The maximum wait time of {0} has run out.", (800 + testTimeoutoffset)));
            }

            return true;
        }

        /// <summary>
        /// Sets up the tunnel in a fixed order: connect, service discovery, attribute discovery,
        /// matching the two characteristic UUIDs to handles, then enabling notifications on each.
        /// SetCharacteristicConfiguration depends on the list that FindAttributeHandles fills, so
        /// the order cannot change. Returns true only when both characteristics were found and
        /// configured; timeouts propagate as exceptions.
        /// </summary>
        private bool ConnectDomTunnelingService(DOMBluetoothLEDevice device)
        {
            ConnectedDevice = device;
            int connection = ConnectBleDevice(device);

            bool SensorReady = false;
            bool CollectorReady = false;

            FindServiceInformations(connection);
            // Handles are cleared before matching so a characteristic missing on this device does
            // not keep a handle from an earlier connection; if a UUID appears more than once, the
            // last match wins.
            CharacteristicCollectorHandle = -1;
            CharacteristicSensorHandle = -1;
            FindAttributeHandles(connection);

            foreach (var item in AttributeCientInformations)
            {
                if (DOMBleHelper.ByteArrayEquals(item.UUID, CollectorCharacteristicUuid))
                {
                    CharacteristicCollectorHandle = item.CharacteristicHandle;
                }

                if (DOMBleHelper.ByteArrayEquals(item.UUID, SensorCharacteristicUuid))
                {
                    CharacteristicSensorHandle = item.CharacteristicHandle;
                }
            }

            if (CharacteristicSensorHandle != -1)
            {
                SensorReady = SetCharacteristicConfiguration(connection, SensorCharacteristicUuid,
                    ClientCharacteristicConfigurationNotify);
            }

            if (CharacteristicCollectorHandle != -1)
            {
                CollectorReady = SetCharacteristicConfiguration(connection, CollectorCharacteristicUuid,
                    ClientCharacteristicConfigurationNotify);
            }

            if (SensorReady && CollectorReady)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// When not connected, scans, sets up the tunnel with the device FindDevices returned, then
        /// waits up to 1000 ms plus the offset for a reply the device may send after connecting and
        /// answers it with 0x0F or 0xF0. The request is written only if a connection exists
        /// afterwards.
        /// </summary>
        private bool Send(byte[] data)
        {
            if (!DeviceIsConnected)
            {
                DOMBluetoothLEDevice device = FindDevices();
                if (device != null)
                {
                    ConnectDomTunnelingService(device);
                    DOMBleHelper.LoggerLog(string.Format("DeviceIsConnected = {0}", DeviceIsConnected));
                    DOMBleHelper.LoggerLog(string.Format("ConnectionHandle = {0}", ConnectionHandle));
                    DOMBleHelper.LoggerLog(string.Format("CharacteristicCollectorHandle = {0}", CharacteristicCollectorHandle));
                    DOMBleHelper.LoggerLog(string.Format("CharacteristicSensorHandle = {0}", CharacteristicSensorHandle));
                }

                // Wait for Respond from Device
                WaitForResponseFromDevice(1000);
            }

            // With no connection nothing is written and false is returned; otherwise the result is
            // whether the acknowledgement arrived.
            return DeviceIsConnected && SendBytesThroughDomTunnelingService(data);
        }

        /// <summary>
        /// The manual event is reset by the callers before the request goes out, so a signal left
        /// from an earlier reply does not end this wait. On a signal the device gets 0x0F for a complete reply or 0xF0 for an
        /// incomplete one. On timeout nothing is written and false is returned.
        /// </summary>
        private bool WaitForResponseFromDevice(int maxWaitTime = 2050)
        {
            if (!ResponseReceivedCompleteEvent.WaitOne(maxWaitTime + testTimeoutoffset))
            {
                DOMBleHelper.LoggerLog("Timeout while waiting for Response.", "ResponseReceivedCompleteEvent");
                return false;
            }
            else
            {
                if (receivePacketsComplete)
                {
                    SendPacketConfirmation();
                }
                else
                {
                    SendPacketNotComplete();
                }
            }

            // True only when the signalled reply had every slot filled; an empty 00 00 reply also
            // counts as complete.
            return receivePacketsComplete;
        }

        // Referenz in dongles.ini, info table
        private void SendPacketConfirmation()
        {
            // Written without response to the sensor characteristic's handle, not the collector's;
            // 0x0F tells the device the reply arrived complete.
            ble_cmd_attclient_write_command(ConnectionHandle, CharacteristicSensorHandle,
                               new byte[] { 0x0F });

            
        }

        /// <summary>
        /// Same write as SendPacketConfirmation but with 0xF0, telling the device that packets were
        /// missing.
        /// </summary>
        private void SendPacketNotComplete()
        {
            ble_cmd_attclient_write_command(ConnectionHandle, CharacteristicSensorHandle,
                               new byte[] { 0xF0 });
        }

        /// <summary>
        /// Writes data into the configuration descriptor that follows the given characteristic in
        /// the discovered list, then waits up to 400 ms plus the offset for the procedure to
        /// complete. Called with 01 00 to enable notifications; returns true or throws
        /// TimeoutException.
        /// </summary>
        private bool SetCharacteristicConfiguration(int connectionId, byte[] characterisitcUuid, byte[] data)
        {
            Int32 attributeHandle = SearchClientCharactaristicConfiguration(characterisitcUuid);

            BgApi.ble_msg_attclient_attribute_write_rsp_t dongleResult = ble_cmd_attclient_attribute_write(
                                             connectionId,
                                             attributeHandle,
                                             data);

            DOMBleHelper.LoggerLog(string.Format("RESULT Service Registration: {0}", dongleResult.result));

            // Fahrlässig 500, da nicht genau bestimmt werden kann wie lange der Process hierrfür dauert, 5 setzen von wert 410
            if (!ProcedureCompleteEvent.WaitOne(400 + testTimeoutoffset))
            {
                throw new TimeoutException(string.Format("The maximum wait time of {0} has run out.", (400 + testTimeoutoffset)));
            }

            return true;
        }

        /// <summary>
        /// Relies on discovery order: walks the list until the characteristic's UUID is seen, then
        /// returns the handle of the next entry with the 29 02 configuration UUID. Example: entries
        /// collector, X, 29 02 at handle 15, sensor, 29 02 at handle 19 give 15 for the collector
        /// and 19 for the sensor. Returns -1 when the characteristic or a following descriptor is
        /// missing.
        /// </summary>
        private int SearchClientCharactaristicConfiguration(byte[] characterUid)
        {
            bool connectionCharacteristicFound = false;

            foreach (var item in AttributeCientInformations)
            {
                if (connectionCharacteristicFound && DOMBleHelper.ByteArrayEquals(item.UUID, ClientCharacteristicConfigurationUuid))
                {
                    return item.CharacteristicHandle;
                }
                else if (DOMBleHelper.ByteArrayEquals(item.UUID, characterUid))
                {
                    connectionCharacteristicFound = true;
                }
            }

            return -1;
        }

        /// <summary>
        /// Waits up to 300 ms plus the offset for a 0x0F notification on the collector
        /// characteristic; false on timeout.
        /// </summary>
        private bool WaitForReceiveAcknowledgement()
        {
            if (!ReceiveAcknowledgementEvent.WaitOne(300 + testTimeoutoffset))
            {
                DOMBleHelper.LoggerLog(string.Format("Timeout: Receive Acknowledgement is missing."));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Splits the request into parts of up to 18 payload bytes plus a two-byte header and
        /// writes them in order to the collector characteristic, with no wait between parts. Both
        /// events are reset before the first write so an acknowledgement or reply from an earlier
        /// exchange cannot end the waits. Success depends only on the acknowledgement; the write
        /// results are just logged.
        /// </summary>
        private bool SendBytesThroughDomTunnelingService(byte[] data)
        {
            DOMBleHelper.LoggerLog("send data = " + BitConverter.ToString(data));
            // Example: a 40-byte request becomes three writes of 20, 20 and 6 bytes, headed 01 03,
            // 02 03 and 03 03.
            var cxaDataParts = DOMBleHelper.SplitByteArrayIntoBlePackets(data, 18);
            ReceiveAcknowledgementEvent.Reset();
            ResponseReceivedCompleteEvent.Reset();
            foreach (var cxaDataPart in cxaDataParts)
            {
                var CmdCollectionResult = base.ble_cmd_attclient_write_command(
                                   ConnectionHandle,
                                   CharacteristicCollectorHandle,
                                   cxaDataPart);

                DOMBleHelper.LoggerLog("BLE packet = " + BitConverter.ToString(cxaDataPart));
                DOMBleHelper.LoggerLog(string.Format("BLE packet send RESULT: {0}", CmdCollectionResult.result));
            }

            bool success = WaitForReceiveAcknowledgement();
            DOMBleHelper.LoggerLog(string.Format("BLE packets send Success: {0}", success));

            return success;
        }

        /// <summary>
        /// Sends up to five disconnect requests. After each accepted one (result 0) it waits up to
        /// 530 ms plus the offset for the disconnected event and stops once
        /// ProcessConnectionDisconnected has cleared DeviceIsConnected. A request with a non-zero
        /// result is sent again at once without waiting.
        /// </summary>
        private void Disconnect()
        {
            DOMBleHelper.LoggerLog(string.Format("Executing Disconnect."));

            if (DeviceIsConnected)
            {
                for (int i = 0; i < 5; i++)
                {
                    DOMBleHelper.LoggerLog(string.Format("Try number {0} to disconnect.", i + 1));
                    if (!DeviceIsConnected)
                    {
                        DOMBleHelper.LoggerLog(string.Format("Device is already disconnected."));
                        break;
                    }
                    else
                    {
                        BgApi.ble_msg_connection_disconnect_rsp_t dongleResult = ble_cmd_connection_disconnect(
                            ConnectionHandle
                            );

                        if (dongleResult.result == 0)
                        {
                            if (!DisconnectEvent.WaitOne(530 + testTimeoutoffset))
                            {
                                DOMBleHelper.LoggerLog(string.Format("Disconnect had a timeout."));
                            }

                            if (!DeviceIsConnected)
                            {
                                DOMBleHelper.LoggerLog(string.Format("Device disconnected successfully."));
                                break;
                            }
                        }
                    }
                }
            }
            // Forces the flag off even when no matching disconnected event arrived, so the next
            // Send goes through scanning and connecting again.
            DeviceIsConnected = false;
        }
        /// <summary>
        /// Sets the milliseconds added to every timed wait; it affects only waits started after the
        /// call.
        /// </summary>
        public void SetTimeoutOffset(int timeoutOffset)
        {
            testTimeoutoffset = timeoutOffset;

        }
    }
}
