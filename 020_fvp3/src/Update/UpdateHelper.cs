using System;
using System.Net.Http;
using fvp3.Util;
using Newtonsoft.Json;

namespace fvp3.Update
{
    /// <summary>What the update feed answers (JSON).</summary>
    public class UpdateData
    {
        public string version { get; set; }
        public string url { get; set; }
        public string notes { get; set; }
        public bool new_version { get; set; }
        public string new_help_menu { get; set; }
        public string new_action_link { get; set; }
    }

    /// <summary>Reads the update feed (Properties.Settings.UpdateFeedUrl) and compares versions.</summary>
    public class UpdateHelper
    {
        private readonly IUpdateHelperCallbacks callbacks;

        public UpdateHelper(IUpdateHelperCallbacks callbacks)
        {
            this.callbacks = callbacks;
        }

        /// <summary>Fetches the feed; the callback gets null when it cannot be read.</summary>
        public async void CheckForUpdate()
        {
            UpdateData data = null;
            try
            {
                using (var client = new HttpClient { Timeout = TimeSpan.FromSeconds(10) })
                {
                    data = Parse(await client.GetStringAsync(FeedUrl()));
                }
            }
            catch (Exception) { }
            callbacks.UpdateCheckComplete(data);
        }

        public static string FeedUrl()
        {
            return Properties.Settings.Default.UpdateFeedUrl + "?v=" + AppUtils.GetAppVersion();
        }

        public static UpdateData Parse(string json)
        {
            return JsonConvert.DeserializeObject<UpdateData>(json);
        }

        /// <summary>True when candidate is a higher dotted version than current; false if either does not parse.</summary>
        public static bool IsVersionNewer(string candidate, string current)
        {
            Version a, b;
            return Version.TryParse(candidate, out a) && Version.TryParse(current, out b) && a > b;
        }

        private static readonly DateTime epoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        public static DateTime ConvertFromUnixTimestamp(long timestamp) { return epoch.AddSeconds(timestamp); }

        public static long ConvertToUnixTimestamp(DateTime date) { return (long)(date.ToUniversalTime() - epoch).TotalSeconds; }
    }
}
