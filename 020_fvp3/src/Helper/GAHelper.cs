/*
 * Builds a GET query from the event name, the URL-encoded extension (empty when the type is null),
 * the open result, the licence state and the app version. It then sends the query without the
 * caller awaiting it.
 */
using System;
using System.Net.Http;
using fvp3.Data;
using fvp3.Util;

namespace fvp3.Helper
{
    /// <summary>Sends usage events to the analytics endpoint (Properties.Settings.AnalyticsUrl); failures are ignored.</summary>
    public class GAHelper
    {
        public enum GAFileOpenResult { Opened, NotOpened, Canceled }

        private static readonly HttpClient client = new HttpClient { Timeout = TimeSpan.FromSeconds(5) };

        public async void TrackOpenFileEvent(string filePath, FileType fileType, LicenseState licenseState, GAFileOpenResult result)
        {
            string url = Properties.Settings.Default.AnalyticsUrl
                + "?e=open&t=" + UrlHelper.EncodeUrl(fileType == null ? "" : fileType.Extension)
                + "&r=" + result + "&u=" + licenseState + "&v=" + AppUtils.GetAppVersion();
            // A request that runs past five seconds ends up in this catch as well.
            try { (await client.GetAsync(url)).Dispose(); }
            catch (Exception) { }
        }
    }
}
