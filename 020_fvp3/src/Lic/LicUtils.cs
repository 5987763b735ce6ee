/*
 * Keeps the licence as one encrypted string in a file under the local app data folder. Every
 * reader decrypts that string afresh and checks the type letter before it uses a field. Data that
 * does not decrypt to four fields makes the readers return false, 0, Unknown or null, except that
 * ExpireTrialForLicense falls back to the dummy expired record.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using fvp3.Util;

namespace fvp3.Lic
{
    /// <summary>Codes of key checks and of the activation server, compared as int.</summary>
    public static class LicenseValidationResult
    {
        /// <summary>
        /// These codes take their values from OnlineLicUtils so that server replies compare
        /// directly with these names; VALID is the only code defined here.
        /// </summary>
        public const int ERROR_CONNECTING = OnlineLicUtils.OL_ERR_SERVER;
        public const int ERROR_NO_INTERNET = OnlineLicUtils.OL_ERR_CONNECT;
        public const int VALID = 10;
        public const int ACTIVATED = OnlineLicUtils.AL_REG_ACTIVATION_SUCCESSFUL;
        public const int ERROR_MAX_USED = OnlineLicUtils.AL_REG_TOO_MANY_ACTIVATIONS;
        public const int INVALID = OnlineLicUtils.AL_REG_INVALID_KEY;
        public const int ERROR_REFUNDED = OnlineLicUtils.AL_REG_REVOKED;
    }

    /// <summary>
    /// The licence file: one encrypted record "type|key|UTC ticks|state", where type is T (trial),
    /// R (registered) or D (dummy expired trial) and state is A (activated) or D (deactivated).
    /// Keys are only checked for their form here; the licence server decides whether they hold.
    /// </summary>
    public static class LicUtils
    {
        public enum LicActivatedState { Activated, Deactivated, Unknown }

        /// <summary>
        /// Changing any of these three values means existing licence files no longer decrypt to
        /// their old records.
        /// </summary>
        private const string PASSPHRASE = "<LICENSE_FILE_PASSPHRASE>";
        private const string SALT = "<LICENSE_FILE_SALT>";
        private const string IV = "<LIC_FILE_IV_16>";
        /// <summary>
        /// Five groups of five upper-case letters or digits, joined by dashes, as in
        /// ABCDE-12345-FGHIJ-67890-KLMNO; lower case or missing dashes fail.
        /// </summary>
        private static readonly Regex keyFormat = new Regex("^[A-Z0-9]{5}(-[A-Z0-9]{5}){4}$");

        public static string GetLicenseDir() { return FileUtils.GetLocalAppDataFolder() + "\\File Viewer Plus 3\\lic"; }

        private static string licenseFilePath() { return GetLicenseDir() + "\\license.dat"; }

        public static bool LicenseFileExists() { return FileUtils.FileExists(licenseFilePath()); }

        public static bool SaveLicenseFile(string data)
        {
            // The folder is not created here, so a missing GetLicenseDir or any other write error
            // gives false.
            try { File.WriteAllText(licenseFilePath(), data); return true; }
            catch (Exception) { return false; }
        }

        public static string LoadLicenseFileData()
        {
            // Null for a missing file or any other read error.
            try { return File.ReadAllText(licenseFilePath()); }
            catch (Exception) { return null; }
        }

        public static string GetMachineFingerprint()
        {
            // The result changes whenever the machine name, the user name or the processor count
            // changes.
            return HashUtils.SHA1(Environment.MachineName + "|" + Environment.UserName + "|" + Environment.ProcessorCount);
        }

        public static int ValidateTrialKey(string key) { return validateKey(key); }

        public static int ValidateRegKey(string key) { return validateKey(key); }

        private static int validateKey(string key)
        {
            return key != null && keyFormat.IsMatch(key) ? LicenseValidationResult.VALID : LicenseValidationResult.INVALID;
        }

        private static string encrypt(string type, string key, DateTime date, string state)
        {
            // Ticks are written with the invariant culture so that dateOf can parse them back; a
            // registered, deactivated record reads R|key|ticks|D.
            string plain = type + "|" + key + "|" + date.Ticks.ToString(CultureInfo.InvariantCulture) + "|" + state;
            return Rijndael.Encrypt(plain, PASSPHRASE, SALT, "SHA1", 2, IV, 256);
        }

        /// <summary>The four fields of a licence record, or null when it does not decrypt.</summary>
        private static string[] decrypt(string data)
        {
            try
            {
                string[] f = Rijndael.Decrypt(data, PASSPHRASE, SALT, "SHA1", 2, IV, 256).Split('|');
                // A key in the required form contains no '|', so a record written with such a key
                // splits into exactly four fields.
                return f.Length == 4 ? f : null;
            }
            catch (Exception) { return null; }
        }

        private static DateTime dateOf(string[] f) { return new DateTime(long.Parse(f[2], CultureInfo.InvariantCulture), DateTimeKind.Utc); }

        /// <summary>
        /// The date stored for a trial is its expiry, and GetTrialDaysLeft measures against that
        /// date.
        /// </summary>
        public static string EncryptTrialLicense(string key, DateTime expiry) { return encrypt("T", key, expiry, "A"); }

        public static string EncryptRegLicense(string key, DateTime activated, bool deactivated)
        {
            return encrypt("R", key, activated, deactivated ? "D" : "A");
        }

        public static string GetDummyExpiredTrialLicense() { return encrypt("D", "", DateTime.MinValue, "D"); }

        public static bool IsDummyTrialLicense(string data)
        {
            var f = decrypt(data);
            return f != null && f[0] == "D";
        }

        public static bool ValidateTrialLicense(string data)
        {
            var f = decrypt(data);
            // Checks only that the record decrypts, has type T and has a key of the right form;
            // expiry is left to GetTrialDaysLeft.
            return f != null && f[0] == "T" && ValidateTrialKey(f[1]) == LicenseValidationResult.VALID;
        }

        public static bool ValidateRegLicense(string data)
        {
            var f = decrypt(data);
            return f != null && f[0] == "R" && ValidateRegKey(f[1]) == LicenseValidationResult.VALID;
        }

        /// <summary>Whole days until the trial's expiry, rounded up; 0 or less once expired.</summary>
        public static int GetTrialDaysLeft(string data)
        {
            var f = decrypt(data);
            if (f == null || f[0] != "T") return 0;
            // Expiry 36 hours ahead gives 1.5 days, rounded up to 2. Expiry 2 hours past gives
            // about -0.08, rounded up to 0. Expiry 30 hours past gives -1.25, rounded up to -1.
            return (int)Math.Ceiling((dateOf(f) - DateTime.UtcNow).TotalDays);
        }

        public static string ExpireTrialForLicense(string data)
        {
            var f = decrypt(data);
            // Any record that decrypts, whatever its type, is rewritten as a trial that expires
            // now and keeps the same key.
            return f == null ? GetDummyExpiredTrialLicense() : EncryptTrialLicense(f[1], DateTime.UtcNow);
        }

        public static LicActivatedState GetRegActivatedState(string data)
        {
            var f = decrypt(data);
            if (f == null || f[0] != "R") return LicActivatedState.Unknown;
            // Any state letter other than A counts as deactivated.
            return f[3] == "A" ? LicActivatedState.Activated : LicActivatedState.Deactivated;
        }

        public static string SetRegLicenseAsDeactivated(string data)
        {
            var f = decrypt(data);
            // Keeps the key and the stored activation date and only flips the state to D; records
            // that are not registered give null.
            return f == null || f[0] != "R" ? null : EncryptRegLicense(f[1], dateOf(f), true);
        }

        public static string GetRegKeyWithDashes(string data)
        {
            var f = decrypt(data);
            // Returns the key field of any record that decrypts, trial or registered.
            return f == null ? null : f[1];
        }
    }
}
