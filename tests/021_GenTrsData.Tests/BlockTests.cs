using GenTrsData;
using Xunit;

namespace GenTrsData.Tests
{
    public class BlockTests
    {
        static readonly byte[] Uid = { 0x11, 0x22, 0x33, 0x44 };

        // Expected blocks worked out by hand from the rules: packed bytes 0..14, CRC-8
        // (poly 0x1D, init 0xFF) of bytes 0..14 in byte 15, bytes 0..3 XOR UID, byte 15 XOR block number.
        [Fact]
        public void SingleIDsBlock_PacksTimeZoneAndIdThenCrcAndScramble()
        {
            var ids = new SINGLE_ID[5];
            byte[][] id = { new byte[] { 5, 0x12, 0x34 }, new byte[] { 3, 0xAB, 0xCD }, new byte[] { 0, 0, 1 }, new byte[] { 7, 0xFF, 0xFF }, new byte[] { 1, 2, 3 } };
            byte[] tz = { 1, 32, 5, 2, 10 };
            for (int i = 0; i < 5; i++) { ids[i].ID = id[i]; ids[i].TZ = tz[i]; }
            var block = new byte[16];

            Assert.Equal(1, new DOMTransponder().CreateSingleIDsBlock(ids, ref block, 7, Uid));
            Assert.Equal(new byte[] { 0x14, 0x30, 0x07, 0xBF, 0xAB, 0xCD, 0x20, 0x00, 0x01, 0x0F, 0xFF, 0xFF, 0x49, 0x02, 0x03, 0x09 }, block);

            // Time zone 0 is out of range and must not be packed as time zone 32.
            ids[2].TZ = 0;
            Assert.Equal(0, new DOMTransponder().CreateSingleIDsBlock(ids, ref block, 7, Uid));
        }

        [Fact]
        public void GroupIDsBlock_PacksSixBitValuesThenCrcAndScramble()
        {
            var groups = new byte[20];
            groups[0] = 1; groups[1] = 32; groups[3] = 5; groups[19] = 20;
            var block = new byte[16];

            Assert.Equal(1, new DOMTransponder().CreateGroupIDsBlock(groups, ref block, 3, Uid));
            Assert.Equal(new byte[] { 0x92, 0xD2, 0x17, 0x44, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0x33, 0x4D }, block);
        }
    }
}
