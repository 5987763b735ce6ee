/*
 * Talks to a license server with HTTP form posts for five operations: getting a new trial key,
 * checking a trial, and activating, checking or deactivating a registered key. Each public method
 * picks a PassphraseType and a server script, then calls doAsyncPostRequest. That method calls
 * doPostRequest to send the machine fingerprint, a passphrase, a checksum and an optional key. It
 * then checks the JSON reply and turns every failure into a local error code. Check calls wait 3
 * seconds; the other calls wait 30.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace fvp3.Lic
{
    class OnlineLicUtils
    {
        /// <summary>
        /// Picks the passphrase sent by getPassphrase and the passphrase the reply must echo from
        /// getReturnPassphrase. Each value is used by exactly one public method.
        /// </summary>
        public enum PassphraseType
        {
            NoLicense,
            CheckTrial,
            ActivateLicense,
            CheckActivation,
            DeactivateLicense,
        }

        /// <summary>
        /// The code reports 3, 4 and 6 from doAsyncPostRequest and 2 from GetNewTrialLicense; 1 and
        /// 5 reach callers only as a server "ret" value.
        /// </summary>
        public const int OL_ERR_SERVER = 1;
        public const int OL_ERR_UNKNOWN = 2;
        public const int OL_ERR_CONNECT = 3;
        public const int OL_ERR_JSON_FORMAT = 4;
        public const int OL_ERR_INVALID_REQUEST = 5;
        public const int OL_ERR_INVALID_RESPONSE_CHECKSUM = 6;

        /// <summary>
        /// Codes are grouped by tens for each operation (nl, ct, al, ca, da). Only 13 is set
        /// locally, when a returned trial key fails validation.
        /// </summary>
        public const int NL_TRIAL_NEW = 11;
        public const int NL_TRIAL_EXPIRED = 12;
        public const int NL_TRIAL_ERR_BAD_SN = 13;
        public const int NL_REG_USER = 14;
        public const int NL_REG_USER_DEACTIVATED = 15;
        public const int NL_REG_USER_ERR_BAD_SN = 16;

        public const int CT_OK = 21;
        public const int CT_EXPIRED = 22;
        public const int CT_NOT_FOUND = 23;

        public const int AL_REG_ACTIVATION_SUCCESSFUL = 31;
        public const int AL_REG_TOO_MANY_ACTIVATIONS = 32;
        public const int AL_REG_INVALID_KEY = 33;
        public const int AL_REG_REVOKED = 34;

        public const int CA_OK = 41;
        public const int CA_REVOKED = 42;
        public const int CA_INVALID_KEY = 43;
        public const int CA_DEACTIVATED = 44;
        public const int CA_ACTIVATION_NOT_FOUND = 45;

        public const int DA_OK = 51;
        public const int DA_NO_ACTIVATION_FOUND = 52;


        /// <summary>
        /// Exceptions from the connection or a timeout go up to doAsyncPostRequest. The body is
        /// read whatever the HTTP status, so a non-JSON error page becomes OL_ERR_JSON_FORMAT
        /// there.
        /// </summary>
        static async Task<string> doPostRequest(string url, PassphraseType passphraseType, string key, int timeout)
        {
            string responseStr = null;
            using (var client = new System.Net.Http.HttpClient())
            {
                string fingerprint = LicUtils.GetMachineFingerprint();
                string passphrase = getPassphrase(passphraseType);
                // "c" is the lower-cased HashUtils.SHA1 of the fingerprint followed by the
                // passphrase, so the server can check both fields together.
                var values = new Dictionary<string, string>
                {
                    { "fingerprint", fingerprint },
                    { "passphrase", passphrase },
                    { "c", HashUtils.SHA1(fingerprint + getPassphrase(passphraseType)).ToLower() }
                };
                // "k" is added only for a non-blank key. Trial calls pass null and send no key.
                if (!string.IsNullOrWhiteSpace(key))
                {
                    values.Add("k", key);

                }

                var content = new System.Net.Http.FormUrlEncodedContent(values);

                // The timeout is given in milliseconds, so 3000 means 3 seconds. HttpClient only
                // accepts a timeout set before its first request.
                client.Timeout = TimeSpan.FromMilliseconds(timeout);
                var response = await client.PostAsync(url, content);
                responseStr = await response.Content.ReadAsStringAsync();
            }

            return responseStr;
        }

        /// <summary>
        /// Returns (isLocalError, code, reply). When Item1 is true, Item2 is an OL_ERR_* value and
        /// Item3 is null. Otherwise Item2 is the server's "ret" and Item3 is the parsed object.
        /// Checks run in this order: connection, JSON, checksum, ret.
        /// </summary>
        static async Task<Tuple<bool, int, JObject>> doAsyncPostRequest(string url, PassphraseType passphraseType, string key, int timeout)
        {
            string responseStr = null;
            try
            {
                responseStr = await doPostRequest(url, passphraseType, key, timeout);
            }
            catch (Exception)
            {
                return Tuple.Create(true, OL_ERR_CONNECT, (JObject)null);
            }

            JObject jResponse = null;
            try
            {
                jResponse = JObject.Parse(responseStr);
            }
            catch (Exception)
            {
                return Tuple.Create(true, OL_ERR_JSON_FORMAT, (JObject)null);
            }

            string c = null;
            try
            {
                // A missing "c" makes the indexer return null, and ToString then throws. The empty
                // catch leaves c null, so the check below fails with
                // OL_ERR_INVALID_RESPONSE_CHECKSUM.
                c = jResponse["c"].ToString();
            }
            catch (Exception)
            {
            }
            // The reply counts only if it echoes the exact, case-sensitive return passphrase for
            // the same operation.
            if (string.IsNullOrWhiteSpace(c) || !getReturnPassphrase(passphraseType).Equals(c))
            {
                return Tuple.Create(true, OL_ERR_INVALID_RESPONSE_CHECKSUM, (JObject)null);
            }

            int ret;
            try
            {
                // A missing or non-integer "ret", such as "abc", throws here and is reported as a
                // format error.
                ret = jResponse["ret"].ToObject<int>();
            }
            catch (Exception)
            {
                return Tuple.Create(true, OL_ERR_JSON_FORMAT, (JObject)null);
            }

            return Tuple.Create(false, ret, jResponse);
        }

        public static async Task<Tuple<int, string>> GetNewTrialLicense()
        {

            var passphraseType = PassphraseType.NoLicense;
            var regLic = await doAsyncPostRequest(Properties.Settings.Default.LicenseServerUrl + "nl.php", passphraseType, null, 30000);
            if (regLic.Item1)
            {
                return Tuple.Create(regLic.Item2, (string)null);
            }
            var jResponse = regLic.Item3;

            int ret = regLic.Item2;
            // This is a whitelist of the codes nl.php may return. Anything else, including a
            // server-sent 13 or 16, becomes OL_ERR_UNKNOWN.
            if (ret != NL_TRIAL_NEW &&
                    ret != OL_ERR_SERVER && ret != OL_ERR_INVALID_REQUEST && ret != OL_ERR_UNKNOWN && ret != OL_ERR_CONNECT &&
                    ret != NL_REG_USER && ret != NL_REG_USER_DEACTIVATED && ret != NL_TRIAL_EXPIRED)
            {
                return Tuple.Create(OL_ERR_UNKNOWN, (string)null);
            }

            // Only NL_TRIAL_NEW carries a key. Every other allowed code is passed back with no
            // license.
            if (ret != NL_TRIAL_NEW)
            {
                return Tuple.Create(ret, (string)null);
            }


            // The expiry is set on this machine, 14 days from the current UTC time, not taken from
            // the reply.
            DateTime expiry = DateTime.UtcNow.AddDays(14);

            string key;
            try
            {
                key = jResponse["key"].ToString();
            }
            catch (Exception)
            {
                return Tuple.Create(OL_ERR_JSON_FORMAT, (string)null);
            }

            // The key is upper-cased only for validation; the original text is what gets
            // encrypted. Any validation result other than 10 is reported as NL_TRIAL_ERR_BAD_SN.
            if (string.IsNullOrWhiteSpace(key) || LicUtils.ValidateTrialKey(key.ToUpper()) != 10)
            {
                return Tuple.Create(NL_TRIAL_ERR_BAD_SN, (string)null);
            }

            // ret is NL_TRIAL_NEW here, so success returns (11, license).
            string license = LicUtils.EncryptTrialLicense(key, expiry);
            return Tuple.Create(ret, license);
        }

        /// <summary>
        /// Returns Item2 without filtering, so callers get either a local OL_ERR_* code or whatever
        /// "ret" ct.php sent.
        /// </summary>
        public static async Task<int> CheckTrialLicense()
        {
            var passphraseType = PassphraseType.CheckTrial;
            var regLic = await doAsyncPostRequest(Properties.Settings.Default.LicenseServerUrl + "ct.php", passphraseType, null, 3000);

            return regLic.Item2;
        }

        /// <summary>
        /// The key is sent as given. A blank key is sent with no "k" field.
        /// </summary>
        public static async Task<int> ActivateRegLicense(string key)
        {
            var passphraseType = PassphraseType.ActivateLicense;
            var regLic = await doAsyncPostRequest(Properties.Settings.Default.LicenseServerUrl + "al.php", passphraseType, key, 30000);

            return regLic.Item2;
        }

        public static async Task<int> CheckRegLicense(string licData)
        {
            var passphraseType = PassphraseType.CheckActivation;

            // The dashed registration key is taken from stored license data by LicUtils, not
            // passed in by the caller.
            string key = LicUtils.GetRegKeyWithDashes(licData);

            var regLic = await doAsyncPostRequest(Properties.Settings.Default.LicenseServerUrl + "ca.php", passphraseType, key, 3000);

            return regLic.Item2;
        }

        public static async Task<int> DeactivateRegLicense(string licData)
        {
            var passphraseType = PassphraseType.DeactivateLicense;

            // Deactivation finds the activation by the same dashed key that CheckRegLicense sends.
            string key = LicUtils.GetRegKeyWithDashes(licData);

            var regLic = await doAsyncPostRequest(Properties.Settings.Default.LicenseServerUrl + "da.php", passphraseType, key, 30000);

            return regLic.Item2;
        }

        /// <summary>
        /// Gives the passphrase posted as "passphrase" and hashed into "c" by doPostRequest.
        /// </summary>
        static string getPassphrase(PassphraseType passphraseType)
        {
            switch (passphraseType)
            {
                case PassphraseType.NoLicense:
                    return "<NO_LICENSE_PASSPHRASE>";

                case PassphraseType.CheckTrial:
                    return "<CHECK_TRIAL_PASSPHRASE>";

                case PassphraseType.ActivateLicense:
                    return "<ACTIVATE_LICENSE_PASSPHRASE>";

                case PassphraseType.CheckActivation:
                    return "<CHECK_ACTIVATION_PASSPHRASE>";

                case PassphraseType.DeactivateLicense:
                    return "<DEACTIVATE_LICENSE_PASSPHRASE>";

                default:
                    return "";
            }
        }

        /// <summary>
        /// Gives the value the reply's "c" field must equal, checked in doAsyncPostRequest.
        /// </summary>
        static string getReturnPassphrase(PassphraseType passphraseType)
        {
            switch (passphraseType)
            {
                case PassphraseType.NoLicense:
                    return "<NO_LICENSE_RETURN_PASSPHRASE>";

                case PassphraseType.CheckTrial:
                    return "<CHECK_TRIAL_RETURN_PASSPHRASE>";

                case PassphraseType.ActivateLicense:
                    return "<ACTIVATE_LICENSE_RETURN_PASSPHRASE>";

                case PassphraseType.CheckActivation:
                    return "<CHECK_ACTIVATION_RETURN_PASSPHRASE>";

                case PassphraseType.DeactivateLicense:
                    return "<DEACTIVATE_LICENSE_RETURN_PASSPHRASE>";

                default:
                    return "";
            }
        }
    }
}
