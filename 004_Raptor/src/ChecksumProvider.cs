using System;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;

namespace Raptor
{
    /// <summary>
    /// The keyed checksum of a measurement file: HMAC-SHA256 over the file's text (CRLF made LF)
    /// without its checksum line; the first 4 bytes, big-endian, as 10 decimal digits.
    /// </summary>
    public class ChecksumProvider
    {
        private const string Key = "CHECKSUM_KEY_PLACEHOLDER";
        // The same pattern RaptorDataAdapter.UpdateChecksum strips before hashing.
        private const string ChecksumPattern = @"^\s*<Checksum\b[^>]*>\s*\r?\n?";
        private static readonly Regex ChecksumRegex = new Regex(ChecksumPattern, RegexOptions.IgnoreCase | RegexOptions.Multiline);
        private static readonly Regex ValueRegex = new Regex("\\bvalue\\s*=\\s*\"([^\"]*)\"", RegexOptions.IgnoreCase);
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
            return content != null && ChecksumRegex.IsMatch(content.Replace("\r\n", "\n"));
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
            string text = content.Replace("\r\n", "\n");
            Match match = ChecksumRegex.Match(text);
            Match stored = ValueRegex.Match(match.Value);
            if (!stored.Success)
            {
                return false;
            }
            string computed = GetEncryptedChecksum(Encoding.UTF8.GetBytes(text.Remove(match.Index, match.Length)));
            return stored.Groups[1].Value.Trim() == computed;
        }

        public string GetEncryptedChecksum(byte[] content)
        {
            using (var hmac = new HMACSHA256(Encoding.UTF8.GetBytes(Key)))
            {
                byte[] hash = hmac.ComputeHash(content);
                uint value = ((uint)hash[0] << 24) | ((uint)hash[1] << 16) | ((uint)hash[2] << 8) | hash[3];
                return value.ToString("D10");
            }
        }
    }
}
