/*
 * Unit tests of firmware file handling. Pcug.LoadMotFile must parse S-record text, and the
 * gzip-then-scatter wrapping of a .selnodor must be undone by SELNODORFileHandler. The helpers S3
 * and Field build records and 16-byte fields, and FirmwareUpgradeTests reuses them to make whole
 * files. As the asserts show, LoadMotFile and the compression calls return false on success and
 * true on failure.
 */
using System.Collections.Generic;
using System.Text;
using Xunit;

namespace DATACONNECTION.Tests
{
    public class FirmwareFileTests
    {
        // An S3 record with its count and checksum worked out.
        internal static string S3(uint address, byte[] data)
        {
            // The count byte is the data length plus 4 address bytes plus 1 checksum byte, so two
            // data bytes give 0x07.
            List<byte> bytes = new List<byte> { (byte)(data.Length + 5), (byte)(address >> 24), (byte)(address >> 16), (byte)(address >> 8), (byte)address };
            bytes.AddRange(data);
            int sum = 0;
            StringBuilder line = new StringBuilder("S3");
            foreach (byte b in bytes) { line.Append(b.ToString("X2")); sum += b; }
            // The checksum is the low byte of the sum of count, address and data, inverted: a sum
            // of 0x1E6 gives 0x19.
            return line.Append(((byte)~sum).ToString("X2")).ToString();
        }

        internal static byte[] Field(string text)
        {
            byte[] field = new byte[16];
            // Text longer than 16 bytes makes GetBytes throw ArgumentException. Shorter text is
            // followed by zero bytes.
            Encoding.ASCII.GetBytes(text, 0, text.Length, field, 0);
            return field;
        }

        private static Pcug NewPcug()
        {
            Pcug pcug = new Pcug();
            // A handler that ignores the status and color is used in place of any status display.
            pcug.ChangeStatus = (status, color) => { };
            return pcug;
        }

        [Theory]
        [InlineData("")]
        [InlineData("\r\n\r\n")]    // a blank line at the end
        public void GoodRecordsGiveModelVersionAndChecksums(string end)
        {
            // The image mixes \n and \r\n endings and starts with an S0 header. The model and the
            // version sit at the addresses Pcug reads them from, and each is padded to 16 bytes by
            // Field.
            string image = "S00600004844521B\n" + S3(0x073AFFD0, Field("12S")) + "\r\n" + S3(0x073AFFE0, Field("V1.10")) + "\n" + S3(0x07000000, new byte[] { 1, 2 }) + end;
            Pcug pcug = NewPcug();
            Assert.False(pcug.LoadMotFile(Encoding.ASCII.GetBytes(image), true));
            Assert.True(pcug.isDataReady);
            Assert.Equal("12S", pcug.newMotFirmware.modelName);
            Assert.Equal("V1.10", pcug.newFirmwareVersion);
            Assert.False(string.IsNullOrEmpty(pcug.newMotFirmware.checksum8bit));
            Assert.False(string.IsNullOrEmpty(pcug.newMotFirmware.checksum32bit));
        }

        /// <summary>
        /// The first two cases are a record with a wrong checksum and one whose type letter is not
        /// S. Each case must fail, leave no data ready and set errorMessage.
        /// </summary>
        [Theory]
        [InlineData("S3090700000001020304FF")]
        [InlineData("X3090700000001020304EA")]
        [InlineData("S30907000000010203G4E5")]    // not hex in the data
        [InlineData("S309070000")]                // cut short
        [InlineData("S30907000000E5")]            // shorter than its count
        public void BadChecksumOrNonSLineFails(string line)
        {
            Pcug pcug = NewPcug();
            Assert.True(pcug.LoadMotFile(Encoding.ASCII.GetBytes(line), true));
            Assert.False(pcug.isDataReady);
            Assert.NotNull(pcug.errorMessage);
        }

        [Fact]
        public void ShuffledGzipIsUndone()
        {
            byte[] original = Encoding.ASCII.GetBytes(S3(0x07000000, new byte[] { 9, 8, 7, 6, 5 }) + "\n");
            byte[] compressed = null, shuffled = null;
            Assert.False(Compress.GZipCompress(original, ref compressed));
            // Passing true scatters the bytes with interval 3. The result must differ from the
            // input, so that the gather step is really exercised.
            Assert.False(Compress.ShuffleEX(compressed, ref shuffled, true, 3));
            Assert.NotEqual(compressed, shuffled);

            byte[] gathered, extracted;
            Assert.False(SELNODORFileHandler.ShuffleEX(shuffled, out gathered, false, 3));
            Assert.False(SELNODORFileHandler.GZipDecompress(gathered, out extracted));
            Assert.Equal(original, extracted);
            // Decompressing the bytes while they are still scattered must fail, so the gather has
            // to come before the decompression.
            Assert.True(SELNODORFileHandler.GZipDecompress(shuffled, out extracted));
        }
    }
}
