/*
 * Tests of the licence code. They cover the online trial request against a local HTTP endpoint,
 * and the offline encoding, validation and state changes of trial, registered and dummy licences.
 * The online tests redirect the LicenseServerUrl setting to a loopback address: one leaves the
 * port closed, the other answers a single request from a background thread. The offline tests
 * build licences with the Encrypt methods and read them back, so each one checks a round trip
 * through LicUtils.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using fvp3.Lic;
using Xunit;

namespace fvp3.Tests
{
    public class LicenceTests
    {
        /// <summary>
        /// A well-formed key: five groups of five upper-case letters joined by dashes.
        /// MalformedKey_IsInvalid varies exactly this shape.
        /// </summary>
        private const string Key = "ABCDE-FGHIJ-KLMNO-PQRST-UVWXY";

        [Fact]
        public async System.Threading.Tasks.Task NewTrial_ServerNotListening_GivesConnectError()
        {
            // Binding to port 0 lets the system pick a free port. Stopping the listener at once
            // leaves nothing listening there, so the request fails to connect.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            Properties.Settings.Default["LicenseServerUrl"] = "http://127.0.0.1:" + port + "/rd/fvp3/reg/";

            var result = await OnlineLicUtils.GetNewTrialLicense();

            // A connect failure yields OL_ERR_CONNECT and no licence string.
            Assert.Equal(OnlineLicUtils.OL_ERR_CONNECT, result.Item1);
            Assert.Null(result.Item2);
        }

        [Fact]
        public async System.Threading.Tasks.Task NewTrial_RefusingStandIn_GivesChecksumError()
        {
            var listener = new HttpListener();
            // The port is picked from 20000 to 39999, and the listener's prefix must match the URL
            // set below.
            int port = new Random().Next(20000, 40000);
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            var server = new Thread(() =>
            {
                // GetContext blocks until the request arrives; the thread answers exactly one
                // request and closes the response.
                var ctx = listener.GetContext();
                // The reply carries the fields the client reads, but its c value does not pass the
                // client's check, so the result is the checksum error instead of a licence.
                byte[] body = Encoding.UTF8.GetBytes("{\"ret\":11,\"c\":\"refused\",\"key\":\"" + Key + "\"}");
                ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            });
            server.Start();
            Properties.Settings.Default["LicenseServerUrl"] = "http://127.0.0.1:" + port + "/rd/fvp3/reg/";
            try
            {
                var result = await OnlineLicUtils.GetNewTrialLicense();
                Assert.Equal(OnlineLicUtils.OL_ERR_INVALID_RESPONSE_CHECKSUM, result.Item1);
            }
            finally
            {
                // Join waits at most five seconds. Stopping the listener afterwards also ends a
                // GetContext still waiting if no request came.
                server.Join(5000);
                listener.Stop();
            }
        }

        [Fact]
        public void TrialLicence_ValidForFourteenDays()
        {
            // A trial licence expiring 14 days from now reports 14 days left and is not accepted
            // as a registered licence.
            string lic = LicUtils.EncryptTrialLicense(Key, DateTime.UtcNow.AddDays(14));
            Assert.True(LicUtils.ValidateTrialLicense(lic));
            Assert.False(LicUtils.ValidateRegLicense(lic));
            Assert.Equal(14, LicUtils.GetTrialDaysLeft(lic));
        }

        [Fact]
        public void ExpiredTrial_HasNoDaysLeft()
        {
            // Expiring a trial that had five days left brings its remaining days to zero or below.
            string lic = LicUtils.ExpireTrialForLicense(LicUtils.EncryptTrialLicense(Key, DateTime.UtcNow.AddDays(5)));
            Assert.True(LicUtils.GetTrialDaysLeft(lic) <= 0);
        }

        [Fact]
        public void DummyLicence_IsNeitherTrialNorRegistered()
        {
            // The dummy licence is recognised as a dummy but passes neither validator.
            string lic = LicUtils.GetDummyExpiredTrialLicense();
            Assert.True(LicUtils.IsDummyTrialLicense(lic));
            Assert.False(LicUtils.ValidateTrialLicense(lic));
            Assert.False(LicUtils.ValidateRegLicense(lic));
        }

        [Fact]
        public void RegisteredLicence_CanBeDeactivated()
        {
            // Passing false as the last argument gives a licence in the Activated state.
            // SetRegLicenseAsDeactivated returns a licence string whose state reads Deactivated.
            string lic = LicUtils.EncryptRegLicense(Key, DateTime.UtcNow, false);
            Assert.Equal(LicUtils.LicActivatedState.Activated, LicUtils.GetRegActivatedState(lic));
            // The key read back keeps its dashed form.
            Assert.Equal(Key, LicUtils.GetRegKeyWithDashes(lic));
            Assert.Equal(LicUtils.LicActivatedState.Deactivated, LicUtils.GetRegActivatedState(LicUtils.SetRegLicenseAsDeactivated(lic)));
        }

        [Theory]
        [InlineData("ABCDEFGHIJKLMNOPQRSTUVWXY")]
        [InlineData("abcde-fghij-klmno-pqrst-uvwxy")]
        [InlineData("")]
        public void MalformedKey_IsInvalid(string key)
        {
            // Keys without dashes, in lower case, or empty are all INVALID.
            Assert.Equal(LicenseValidationResult.INVALID, LicUtils.ValidateRegKey(key));
        }

        [Fact]
        public void TamperedLicence_IsRejected()
        {
            Assert.False(LicUtils.ValidateTrialLicense("not a licence"));
            // A null licence is not an error here; it is reported as not a dummy licence.
            Assert.False(LicUtils.IsDummyTrialLicense(null));
        }
    }
}
