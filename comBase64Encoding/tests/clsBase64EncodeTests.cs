/*
 * These xUnit tests check clsBase64Encode on several paths. They cover encoding text and a file's
 * bytes, decoding into memory and into a file, and failure reported as false plus errDescription.
 * Two helpers build the decoders' input layout and read back the decoded bytes cut to their
 * reported count. Two tests reuse one instance for a second decode, to show that the later result
 * replaces the earlier one. The last test runs a Windows Forms timer so the message box decode
 * shows cannot block it.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using comBase64Encoding;
using Xunit;

namespace comBase64Encoding.Tests
{
    public class clsBase64EncodeTests
    {
        // Bytes from 0x80 up, with their known Base64 (it holds '+' and '/').
        static readonly byte[] HighBytes = { 0x80, 0x81, 0xFE, 0xFF, 0x7F, 0x00 };
        /// <summary>
        /// Six bytes give eight characters with no padding. For example, 0x80 0x81 0xFE split into
        /// 6-bit groups 32, 8, 7, 62, which are "gIH+".
        /// </summary>
        const string HighBytesBase64 = "gIH+/38A";

        // The decoders expect the encoders' layout: the characters, then one spare element.
        static char[] WithSpare(string base64)
        {
            return (base64 + "\0").ToCharArray();
        }

        static byte[] Decoded(clsBase64Encode coder)
        {
            byte[] bytes = null;
            long count = 0;
            Assert.True(coder.getDecodedBytes(ref bytes, ref count));
            // The returned array may be longer than the result, so only count bytes are kept.
            return bytes.Take((int)count).ToArray();
        }

        /// <summary>
        /// "Man" is 0x4D 0x61 0x6E, whose groups 19, 22, 5, 46 give "TWFu". A single leftover byte
        /// yields two characters plus "==".
        /// </summary>
        [Theory]
        [InlineData("Man", "TWFu")]
        [InlineData("Ma", "TWE=")]
        [InlineData("M", "TQ==")]
        public void base64encode2_encodes_text_with_standard_padding(string text, string expected)
        {
            char[] chars = null;
            long count = 0;
            Assert.True(new clsBase64Encode().base64encode2(text, ref chars, ref count));
            Assert.Equal(expected, new string(chars, 0, (int)count));
        }

        [Fact]
        public void base64encode_encodes_a_files_bytes()
        {
            // GetTempFileName creates an empty file, and finally deletes it even when an assertion
            // fails.
            string file = Path.GetTempFileName();
            File.WriteAllBytes(file, HighBytes);
            char[] chars = null;
            long count = 0;
            try
            {
                Assert.True(new clsBase64Encode().base64encode(file, ref chars, ref count));
                Assert.Equal(HighBytesBase64, new string(chars, 0, (int)count));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Theory]
        [InlineData("TWFu", "Man")]
        [InlineData("TWE=", "Ma")]
        [InlineData("TQ==", "M")]
        public void decodeChars_decodes_to_bytes_in_memory(string base64, string expected)
        {
            var coder = new clsBase64Encode();
            char[] chars = null;
            // A second decode on the same instance hands out its own result alone.
            Assert.True(coder.decodeChars(WithSpare("TWFu"), ref chars));
            Assert.True(coder.decodeChars(WithSpare(base64), ref chars));
            Assert.Equal(expected, new string(chars, 0, expected.Length));
            Assert.Equal(expected.Select(c => (byte)c), Decoded(coder));
        }

        [Fact]
        public void decode_replaces_the_destination_file_with_the_decoded_bytes()
        {
            string file = Path.GetTempFileName();
            // The file starts longer than the result, so output that merely overwrote its start
            // would leave trailing bytes and fail the comparison.
            File.WriteAllText(file, "older and longer content");
            var coder = new clsBase64Encode();
            char[] chars = null;
            try
            {
                coder.setDestFile4DecodedChars(file);
                Assert.True(coder.decodeChars(WithSpare("TWFu"), ref chars));
                Assert.True(coder.decode(WithSpare(HighBytesBase64), ref chars));
                Assert.Equal(HighBytes, File.ReadAllBytes(file));
                Assert.Equal(HighBytes, Decoded(coder));
                // After decoding six bytes, chars has seven elements, one more than the decoded
                // bytes.
                Assert.Equal(HighBytes.Length + 1, chars.Length);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void encoders_answer_false_with_errDescription_for_a_missing_or_empty_file()
        {
            string empty = Path.GetTempFileName();
            char[] chars = null;
            long count = 0;
            try
            {
                var missing = new clsBase64Encode();
                // Only the base temp name exists, so the ".missing" path names no file. Separate
                // instances keep each errDescription tied to its own call.
                Assert.False(missing.base64encode(empty + ".missing", ref chars, ref count));
                Assert.False(string.IsNullOrEmpty(missing.errDescription));

                var emptyFile = new clsBase64Encode();
                // The temp file was never written, so it holds zero bytes.
                Assert.False(emptyFile.base64encode(empty, ref chars, ref count));
                Assert.False(string.IsNullOrEmpty(emptyFile.errDescription));
            }
            finally
            {
                File.Delete(empty);
            }
        }

        [Fact]
        public void decode_without_a_destination_file_answers_false_with_errDescription()
        {
            // decode shows its error in a MsgBox; this timer closes it.
            var closer = new Timer { Interval = 500 };
            closer.Tick += (sender, e) =>
            {
                // ToArray copies OpenForms first, because closing a form removes it from that
                // collection while it is being walked.
                foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
                    form.Close();
            };
            closer.Start();
            var coder = new clsBase64Encode();
            char[] unused = null;
            try
            {
                Assert.False(coder.decode(WithSpare("TWFu"), ref unused));
                Assert.False(string.IsNullOrEmpty(coder.errDescription));
            }
            finally
            {
                // Disposing stops the timer, so it cannot close forms after this test ends.
                closer.Dispose();
            }
        }
    }
}
