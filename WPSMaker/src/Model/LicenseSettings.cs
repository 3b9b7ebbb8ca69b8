using System;
using System.Linq;
using System.Text;
using Microsoft.Win32;
using System.Security.Cryptography;

namespace WPSMaker.Model {
    [Serializable]
    public class LicenseSettings {
        public LicenseSettings() {

        }

        public string Email { get; set; }
        public string Key { get; set; }
        public string Username { get; set; }

        /// <summary>
        /// The key binds username, email, salt and machine hash together. Changing any of these,
        /// their order or the separators invalidates every issued key.
        /// </summary>
        public string ComputeKey(string username, string email) {
            var sha256 = SHA256.Create();

            string salt = "LICENSE_SALT_PLACEHOLDER";
            // Encoding.Unicode is UTF-16, despite the variable name. Switching to UTF-8 would
            // change every hash and break existing keys.
            var utf8_text = Encoding.Unicode.GetBytes(username + '/' + email + '/' + salt + '/' + MachineUid());
            var bytes = sha256.ComputeHash(utf8_text);
            return Convert.ToBase64String(bytes);
        }

        public bool IsValid() {
            // Exact Base64 string comparison, so a key with different padding, whitespace or case
            // fails.
            return ComputeKey(Username, Email) == Key;
        }

        /// <summary>
        /// Computes a Unique UID for this machine
        /// </summary>
        /// <returns></returns>
        /// <remarks>
        /// The string returned by the function IS NOT SUITABLE FOR OBFUSCATION
        /// we just make sure the key is valid for the same machine and license
        /// </remarks>
        public string MachineUid() {
            var sha256 = SHA256.Create();
            var machineUid = "";
            try {
                // A missing key, missing value or denied access all fall back to "". The result is
                // then a fixed hash that is identical on every such machine.
                machineUid = (string)Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Cryptography")
                        .GetValue("MachineGuid", "");
            } catch (Exception) {
                machineUid = "";
            }
            var utf8_text = Encoding.Unicode.GetBytes(machineUid);
            var hash = Convert.ToBase64String(sha256.ComputeHash(utf8_text));
            // Returns only the first 8 Base64 characters of the hash. For a 44-character hash,
            // Math.Min gives 8.
            return hash.Substring(0, Math.Min(8, hash.Length));
        }
    }
}
