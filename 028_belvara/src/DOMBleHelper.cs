/*
 * Static helpers for the dongle code: splitting a request into numbered BLE packets, checking and
 * merging received packet slots, slicing arrays and comparing byte arrays.
 * SplitByteArrayIntoBlePackets builds the same two-byte header, part number then count, that
 * HandleSensorData parses on replies.
 */
using System;
using System.Collections.Generic;
using BgApiDriver;

namespace belvara
{
    public static class DOMBleHelper
    {
        public static void LoggerLog(String v)
        {
        }

        public static void LoggerLog(String v1, String v2)
        {
        }

        public static void TracerLog(String v)
        {
        }

        /// <summary>
        /// True when every slot holds at least one byte; an array with no slots counts as complete.
        /// </summary>
        public static bool CheckBlePacketsComplete(byte[][] data)
        {
            foreach (var item in data)
            {
                if (item == null || item.Length == 0)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Concatenates the slots in index order. Example: slots of 18, 18 and 4 bytes give one
        /// 40-byte array; a total length of zero returns a new empty array.
        /// </summary>
        public static byte[] MergeByteArraysToByteArray(byte[][] data)
        {
            int totalLength = 0;
            foreach (var item in data)
            {
                totalLength += item.Length;
            }

            if (totalLength > 0)
            {
                byte[] result = new byte[totalLength];

                int skip = 0;

                foreach (var item in data)
                {
                    Buffer.BlockCopy(item, 0, result, skip, item.Length);
                    skip = skip + item.Length;
                }

                return result;
            }
            else
            {
                return new byte[0];
            }
        }

        /// <summary>
        /// Copies take bytes starting at skip; the range must lie inside source, or
        /// Buffer.BlockCopy throws.
        /// </summary>
        public static byte[] GetPartOfArray(byte[] source, int skip, int take)
        {
            var partOfArray = new byte[take];
            Buffer.BlockCopy(source, skip, partOfArray, 0, take);

            return partOfArray;
        }

        /// <summary>
        /// Copies everything from skip to the end of source.
        /// </summary>
        public static byte[] GetPartOfArray(byte[] source, int skip)
        {
            var partOfArray = new byte[source.Length - skip];
            Buffer.BlockCopy(source, skip, partOfArray, 0, source.Length - skip);

            return partOfArray;
        }

        /// <summary>
        /// Compares length and content at once by comparing the dash-separated hex strings of both
        /// arrays.
        /// </summary>
        public static bool ByteArrayEquals(byte[] a1, byte[] a2)
        {
            string a1String = BitConverter.ToString(a1);
            string a2String = BitConverter.ToString(a2);

            if (a1String == a2String)
                return true;

            return false;
        }

        /// <summary>
        /// Parses two hex digits per byte, for example "0A1F" into 0x0A and 0x1F.
        /// </summary>
        public static byte[] StringToByteArray(string hex)
        {
            int NumberChars = hex.Length;
            byte[] bytes = new byte[NumberChars / 2];

            for (int i = 0; i < NumberChars; i += 2)
            {
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);

            }
            return bytes;
        }

        /// <summary>
        /// Cuts data into parts of at most maxPartLength bytes, each prefixed with its 1-based
        /// number and the total count. Example: 40 bytes with 18 give count 3 and parts 01 03 plus
        /// 18 bytes, 02 03 plus 18 bytes, 03 03 plus 4 bytes. Parts are produced lazily as the
        /// caller enumerates, and empty data yields none.
        /// </summary>
        public static IEnumerable<byte[]> SplitByteArrayIntoBlePackets(byte[] data, int maxPartLength = 18)
        {
            double dcount = (double)data.Length / (double)maxPartLength;
            int count = (int)Math.Ceiling(dcount);

            byte part = 0x01;
            int splitlength = data.Length;
            int skip = 0;

            while (splitlength > 0)
            {
                var partLength = Math.Min(splitlength, maxPartLength);
                var partData = GetPartOfArray(data, skip, partLength);

                // Add first byte for collecting in correct order and count total blePackets
                var partDataWithPreAndAppend = new byte[partData.Length + 2];
                partDataWithPreAndAppend[0] = part;
                partDataWithPreAndAppend[1] = (byte)count;
                Buffer.BlockCopy(partData, 0, partDataWithPreAndAppend, 2, partData.Length);

                yield return partDataWithPreAndAppend;

                splitlength -= partLength;
                skip += partLength;
                part++;
            }

        }

    }
}
