using System.Collections.Generic;
using System.Net;
using RestSharp;

namespace RalvaVik.RestApi
{
    /// <summary>
    /// Sends the calls of one agent: the headers set here go on every call, and the custom header
    /// (when a key is set) carries the current CustomHeaderValue.
    /// </summary>
    public class RestClient
    {
        public Dictionary<string, string> Headers { get; set; } = new Dictionary<string, string>();
        public string CustomHeaderKey { get; set; }
        public string CustomHeaderValue { get; set; }

        /// <summary>Sends one call and returns the response text; a failed call throws with the
        /// status name as message (e.g. "Unauthorized") and a WebException inside.</summary>
        internal string Send(string url, string method, string body)
        {
            var request = new RestRequest(url, (Method)System.Enum.Parse(typeof(Method), method, true));
            foreach (var header in Headers)
            {
                if (header.Key == "Content-Type") continue;
                request.AddHeader(header.Key, header.Value);
            }
            if (!string.IsNullOrEmpty(CustomHeaderKey) && CustomHeaderValue != null)
                request.AddHeader(CustomHeaderKey, CustomHeaderValue);
            if (body != null)
                request.AddStringBody(body, "application/json");

            using (var client = new RestSharp.RestClient())
            {
                var response = client.Execute(request);
                if (response.IsSuccessful) return response.Content;
                if (response.StatusCode == 0)
                    throw new System.Exception(response.ErrorMessage, new WebException(response.ErrorMessage, response.ErrorException));
                throw new System.Exception(response.StatusCode.ToString(), new WebException(response.StatusCode + ": " + response.Content));
            }
        }
    }
}
