/*
 * Splits a 10-byte manufacturer payload from a connectable advertisement into device type, serial
 * number, object ID and tunnel service version byte arrays.
 */
using System;

namespace belvara
{
    public class DOMBluetoothLEManufacturerDataConnectableUndirected
    {
        public byte[] DeviceType { get; private set; } = new byte[1];
        public byte[] SerialNo { get; private set; } = new byte[4];
        public byte[] ObjectID { get; private set; } = new byte[4];
        public byte[] DOMTunnelServiceVersion { get; private set; } = new byte[1];

        public bool FillFrom(byte[] responseData)
        {
            // Needs exactly 1+4+4+1 = 10 bytes. Any other length returns false and leaves the
            // earlier (initially zero-filled) arrays unchanged.
            if (responseData.Length == 10)
            {
                DeviceType = GetPartOfArray(responseData, 0, 1);
                SerialNo = GetPartOfArray(responseData, 1, 4);
                ObjectID = GetPartOfArray(responseData, 5, 4);
                DOMTunnelServiceVersion = GetPartOfArray(responseData, 9, 1);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns a new array of take bytes copied from source starting at skip. Buffer.BlockCopy
        /// throws if that range runs past the end of source.
        /// </summary>
        private byte[] GetPartOfArray(byte[] source, int skip, int take)
        {
            byte[] result = new byte[take];
            Buffer.BlockCopy(source, skip, result, 0, take);
            return result;
        }
    }
}
