/*
 * Splits a scan response manufacturer payload into a 12-byte CPU ID followed by a 7-byte
 * transponder GUID.
 */
using System;

namespace belvara
{
    public class DOMBluetoothLEManufacturerDataScanResponse
    {
        public byte[] CPUID { get; private set; } = new byte[12];
        public byte[] TransponderGUID { get; private set; } = new byte[7];

        public bool FillFrom(byte[] responseData)
        {
            // Needs at least 12+7 = 19 bytes; extra trailing bytes are ignored. Shorter input
            // returns false and keeps the zero-filled defaults.
            if (responseData.Length >= 19)
            {
                CPUID = GetPartOfArray(responseData, 0, 12);
                TransponderGUID = GetPartOfArray(responseData, 12, 7);
                return true;
            }
            return false;
        }

        private byte[] GetPartOfArray(byte[] source, int skip, int take)
        {
            byte[] result = new byte[take];
            Buffer.BlockCopy(source, skip, result, 0, take);
            return result;
        }
    }
}
