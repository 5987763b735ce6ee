/*
 * Builds agent jobs as JSON, runs them either in this process through AgentRun or in a separate
 * mono AgentHost.exe, and provides a small local HTTP server for agents to call. A test composes a
 * job from Setting and Upload entries with Job, then passes it to Run or RunHost. It reads the
 * published events back through Output. StandIn answers each accepted connection on a background
 * thread and logs every request into Requests, which tests inspect after the run.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using AgentHost;
using Newtonsoft.Json.Linq;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace RalvaVik.Tests
{
    /// <summary>Builds host jobs and local stand-in services for the tests.</summary>
    internal static class Jobs
    {
        /// <summary>
        /// parentOutputs is a comma list of Name:Type pairs, so "Alc:Double,Acid:Double" becomes
        /// [{Name: Alc, Type: Double}, {Name: Acid, Type: Double}]. batches is serialized as given,
        /// with each inner array being one batch of events. UniqueId is always 7, and tests that
        /// need another id overwrite it on the returned object.
        /// </summary>
        public static JObject Job(string agent, JArray template, string parentOutputs = null, object batches = null)
        {
            var job = new JObject { ["Agent"] = agent, ["UniqueId"] = 7, ["Template"] = template };
            if (parentOutputs != null)
                job["ParentOutputs"] = new JArray(parentOutputs.Split(',').Select(p => new JObject { ["Name"] = p.Split(':')[0], ["Type"] = p.Split(':')[1] }));
            if (batches != null) job["Batches"] = JArray.FromObject(batches);
            return job;
        }

        /// <summary>
        /// A null value leaves the Value key out entirely instead of writing a JSON null.
        /// </summary>
        public static JObject Setting(string type, string key, object value) =>
            value == null ? new JObject { ["Type"] = type, ["Key"] = key } : new JObject { ["Type"] = type, ["Key"] = key, ["Value"] = JToken.FromObject(value) };

        /// <summary>
        /// The file travels as a FileUpload setting whose Value holds the file name and the
        /// content, encoded as UTF-8 bytes in Base64.
        /// </summary>
        public static JObject Upload(string key, string name, string content) =>
            Setting("FileUpload", key, new JObject { ["Name"] = name, ["Content"] = Convert.ToBase64String(Encoding.UTF8.GetBytes(content)) });

        /// <summary>The settings template shipped for the agent type, as the host finds it beside the assembly.</summary>
        public static string Component(string type) =>
            File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Components", type, "Component.json"));

        /// <summary>
        /// Constructs the run and executes it to completion on the calling thread, then returns it
        /// so tests can inspect Published, Errors and ValidationMessages. Tests that must act
        /// during a run call Start, Receive and Stop on an AgentRun themselves.
        /// </summary>
        public static AgentRun Run(JObject job)
        {
            var run = new AgentRun(job);
            run.Run();
            return run;
        }

        /// <summary>Runs the job as the README does, in an AgentHost.exe process of its own, and returns what it
        /// printed. Agents that embed Python call their stand-in this way: with both in one Mono process, a garbage
        /// collection waits for the thread inside Python, which waits for the stand-in's thread the collection stopped.</summary>
        public static (string Output, string Errors) RunHost(JObject job, string name = null, string value = null)
        {
            // The job goes to a temporary file whose path is the host's only argument. The file is
            // deleted only after the host has exited.
            var file = Path.GetTempFileName();
            File.WriteAllText(file, job.ToString());
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AgentHost.exe") + "\" \"" + file + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // The optional variable is set only in the child's environment, so this process's
            // environment is untouched.
            if (name != null) start.EnvironmentVariables[name] = value;
            using (var host = Process.Start(start))
            {
                // Standard error is drained asynchronously while standard output is read to the
                // end. This way the host cannot block on a full error pipe while this side waits
                // on the output pipe.
                var errors = host.StandardError.ReadToEndAsync();
                var output = host.StandardOutput.ReadToEnd();
                host.WaitForExit();
                File.Delete(file);
                return (output, errors.Result);
            }
        }

        /// <summary>
        /// Concatenates the events of every publish on the endpoint in publish order, so two polls
        /// of two rows each give four events.
        /// </summary>
        public static JArray Output(this AgentRun run, string endpoint = "Output") =>
            new JArray(run.Published.Where(p => p.Endpoint == endpoint).SelectMany(p => p.Events));

        /// <summary>
        /// Binding port 0 lets the system choose a free loopback port, which is read back before
        /// the listener is released.
        /// </summary>
        public static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }
    }

    /// <summary>A request as the HTTP stand-in received it; ResponseHeaders go back with the answer.</summary>
    internal class StandInRequest
    {
        public string HttpMethod;
        public Uri Url;
        /// <summary>
        /// Header names compare case-insensitively, so handlers can look up "Authorization" or
        /// "Content-Length" whatever casing the client sent.
        /// </summary>
        public NameValueCollection Headers = new NameValueCollection(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Filled from the URL's query. Keys and values are percent-decoded, and '+' is read as a
        /// space in values only.
        /// </summary>
        public NameValueCollection QueryString = new NameValueCollection();
        /// <summary>
        /// A handler may add entries here, and each one is written into the response head after the
        /// fixed headers.
        /// </summary>
        public NameValueCollection ResponseHeaders = new NameValueCollection();
    }

    /// <summary>An HTTP/1.1 stand-in on 127.0.0.1 (one connection at a time, on its own thread) that
    /// answers each request through the given handler.</summary>
    internal sealed class StandIn : IDisposable
    {
        /// <summary>
        /// Port 0 lets the system pick the port, and Url is built from the port it assigned.
        /// </summary>
        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        public string Url { get; }
        /// <summary>
        /// Each entry reads "METHOD path?query body", for example "POST /orders/42?currency=EUR
        /// {\"qty\":3}". It is written under a lock because the server thread fills it.
        /// </summary>
        public List<string> Requests { get; } = new List<string>();

        public StandIn(Func<StandInRequest, string, (int Status, string Body)> handler)
        {
            listener.Start();
            Url = "http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/";
            // The accept loop ends when Dispose stops the listener, because AcceptTcpClient then
            // throws.
            new Thread(() =>
            {
                while (true)
                {
                    TcpClient client;
                    try { client = listener.AcceptTcpClient(); } catch { return; }
                    // Each connection carries exactly one request. The response says Connection:
                    // close, and the client is disposed once it has been answered.
                    using (client)
                    using (var stream = client.GetStream())
                    {
                        var reader = new StreamReader(stream, Encoding.UTF8);
                        var first = reader.ReadLine()?.Split(' ');
                        // A connection that closes before sending a request line, or whose line
                        // has fewer than two space-separated parts, is dropped without an answer.
                        if (first == null || first.Length < 2) continue;
                        // The request target is resolved against the server's own URL, so a path
                        // such as "/api/chat" becomes an absolute Uri.
                        var request = new StandInRequest { HttpMethod = first[0], Url = new Uri(new Uri(Url), first[1]) };
                        // Headers are read up to the first blank line. Each is split at its first
                        // colon, and the value is trimmed.
                        for (var line = reader.ReadLine(); !string.IsNullOrEmpty(line); line = reader.ReadLine())
                            request.Headers[line.Substring(0, line.IndexOf(':'))] = line.Substring(line.IndexOf(':') + 1).Trim();
                        foreach (var pair in request.Url.Query.TrimStart('?').Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
                            request.QueryString[Uri.UnescapeDataString(pair.Split('=')[0])] = Uri.UnescapeDataString(pair.Substring(pair.IndexOf('=') + 1).Replace('+', ' '));
                        // The body is exactly Content-Length characters, or none when the header
                        // is absent. The loop keeps reading because a single Read may return fewer
                        // characters than asked for.
                        var body = new char[int.Parse(request.Headers["Content-Length"] ?? "0")];
                        for (int read = 0; read < body.Length;) read += reader.Read(body, read, body.Length - read);
                        lock (Requests) Requests.Add(request.HttpMethod + " " + request.Url.PathAndQuery + " " + new string(body));
                        int status; string answer;
                        // A handler exception becomes a 500 answer whose body is the exception
                        // text, so the agent sees a failing server rather than a dropped
                        // connection.
                        try { (status, answer) = handler(request, new string(body)); }
                        catch (Exception ex) { (status, answer) = (500, ex.ToString()); }
                        // A null answer is sent as an empty body. Content-Length counts the UTF-8
                        // bytes, not the characters.
                        var bytes = Encoding.UTF8.GetBytes(answer ?? "");
                        var head = new StringBuilder("HTTP/1.1 " + status + " Stand-in\r\nContent-Type: application/json\r\nConnection: close\r\nContent-Length: " + bytes.Length + "\r\n");
                        foreach (string name in request.ResponseHeaders) head.Append(name + ": " + request.ResponseHeaders[name] + "\r\n");
                        var headBytes = Encoding.ASCII.GetBytes(head.Append("\r\n").ToString());
                        stream.Write(headBytes, 0, headBytes.Length);
                        stream.Write(bytes, 0, bytes.Length);
                    }
                }
            }) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Stopping the listener also ends the accept thread at its next accept.
        /// </summary>
        public void Dispose() => listener.Stop();
    }
}
