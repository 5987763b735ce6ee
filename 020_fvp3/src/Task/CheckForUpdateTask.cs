/*
 * Downloads the update feed with a 10-second timeout and blocks until it arrives. The parsed reply
 * goes into UpdateData; on any failure it sets ConnectionError and passes the exception message to
 * SetError.
 */
using System;
using System.Net.Http;
using fvp3.Update;

namespace fvp3.Task
{
    /// <summary>Reads the update feed behind LoadTaskForm.</summary>
    public class CheckForUpdateTask : LoadTask
    {
        public bool ConnectionError { get; private set; }
        public UpdateData UpdateData { get; private set; }

        public CheckForUpdateTask(string inputPath, Object[] args) : base(inputPath, args) { }

        public override bool Execute()
        {
            try
            {
                using (var client = new HttpClient { Timeout = TimeSpan.FromSeconds(10) })
                {
                    // Result blocks this thread until the download ends, so a failure arrives here
                    // wrapped in an AggregateException.
                    UpdateData = UpdateHelper.Parse(client.GetStringAsync(UpdateHelper.FeedUrl()).Result);
                }
                return true;
            }
            catch (Exception ex)
            {
                ConnectionError = true;
                SetError(ex.Message);
                return false;
            }
        }
    }
}
