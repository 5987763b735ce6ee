/*
 * Builds tracking URLs by adding version, culture, license state, app source, affiliate and a
 * random number as query parameters, and opens URLs or escapes strings.
 */
using fvp3.Util;
using System;
using System.Linq;

namespace fvp3.Helper
{
    public class UrlHelper
    {
        public static string GetTrackingUrl(string baseUrl)
        {
            string startSign;
            // A base that already holds a query continues it, for example "page?x=1" becomes
            // "page?x=1&v=...".
            if (baseUrl.Contains("?")) { startSign = "&"; } else { startSign = "?"; }


            string licenseState;
            // Any license state other than registered or trial maps to "e".
            if (Globals.LicenseStateFvp.Equals(LicenseState.Registered)) { licenseState = "r"; }
            else if (Globals.LicenseStateFvp.Equals(LicenseState.Trial)) { licenseState = "t"; }
            else { licenseState = "e"; }


            var rnd = new Random();
            // The upper bound is exclusive, so the value lies between 99999999 and 999999998 and
            // the URL differs between calls.
            var rndInt = rnd.Next(99999999, 999999999);


            var appSourceAffiliate = AppSourceHelper.GetAppSourceAndAffiliate();

            // These values are concatenated without escaping.
            return (baseUrl
                + startSign
                + "v=" + AppUtils.GetAppVersion()
                + "&lng=" + CultureUtils.GetCurrentCultureCode()
                + "&u=" + licenseState                
                + "&s=" + appSourceAffiliate.Item1
                + "&a=" + appSourceAffiliate.Item2
                + "&rnd=" + rndInt);

        }



        /// <summary>
        /// If something get wrong, return false
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public static bool OpenUrl(String url)
        {
            try
            {
                // Any exception from Process.Start makes the method return false.
                System.Diagnostics.Process.Start(url);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }


        public static string EncodeUrl(string url)
        {
            // EscapeDataString also escapes "&", "?" and "/", so "a b&c" becomes "a%20b%26c".
            return Uri.EscapeDataString(url);
        }


    }
}
