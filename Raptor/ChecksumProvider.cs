using Checksum;
using System.Text;

namespace Raptor
{
    /// <summary>
    /// The keyed checksum of a measurement file: HMAC-SHA256 over the file's text (CRLF made LF)
    /// without its checksum line; the first 4 bytes, big-endian, as 10 decimal digits.
    /// </summary>
    public class ChecksumProvider
    {
        private static readonly ChecksumProvider instance = new ChecksumProvider();

        private ChecksumProvider()
        {
        }

        public static ChecksumProvider Instance()
        {
            return instance;
        }

        /// <summary>
        /// Content carries a &lt;Checksum&gt; element, so it must be checked on load and rewritten on save.
        /// </summary>
        public static bool IsCheckSumValidationNeeded(string content)
        {
            return content != null && ChecksumCalculator.XmlLine.IsMatch(content.Replace("\r\n", "\n"));
        }

        /// <summary>
        /// True when the stored checksum equals the one computed over the content without it;
        /// content with no checksum element needs no validation.
        /// </summary>
        public bool ValidateContent(string content)
        {
            if (!IsCheckSumValidationNeeded(content))
            {
                return true;
            }
            string stored = ChecksumCalculator.StoredChecksum(content);
            return stored != "" && stored == ChecksumCalculator.ComputeChecksum(ChecksumCalculator.StripText(content), ChecksumCalculator.PrivateKey);
        }

        public string GetEncryptedChecksum(byte[] content)
        {
            return ChecksumCalculator.ComputeChecksum(Encoding.UTF8.GetString(content), ChecksumCalculator.PrivateKey);
        }
    }
}
