// Stands in for the Azure AI Document Intelligence client library (Azure.AI.DocumentIntelligence):
// the two clients and the members the agents call, speaking the service's REST API
// (api-version 2024-11-30) at the endpoint they are given.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace Azure.AI.DocumentIntelligence
{
    internal class ServiceConnection
    {
        private const string ApiVersion = "api-version=2024-11-30";
        private readonly Uri endpoint;
        private readonly HttpClient http = new HttpClient();

        public ServiceConnection(Uri endpoint, AzureKeyCredential credential)
        {
            this.endpoint = endpoint;
            http.DefaultRequestHeaders.Add("Ocp-Apim-Subscription-Key", credential.Key);
        }

        public Uri Url(string path) => new Uri(endpoint, "documentintelligence/" + path + (path.Contains("?") ? "&" : "?") + ApiVersion);

        public async Task<JObject> SendAsync(HttpRequestMessage request)
        {
            using (var response = await http.SendAsync(request).ConfigureAwait(false))
            {
                var text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                if (!response.IsSuccessStatusCode)
                    throw new RequestFailedException((int)response.StatusCode, "Service request failed: " + (int)response.StatusCode + " " + text);
                if (response.Headers.TryGetValues("Operation-Location", out var location))
                    return new JObject { ["operationLocation"] = location.First() };
                return string.IsNullOrWhiteSpace(text) ? new JObject() : JObject.Parse(text);
            }
        }

        public JObject Get(Uri url) => SendAsync(new HttpRequestMessage(HttpMethod.Get, url)).GetAwaiter().GetResult();
    }

    public class DocumentIntelligenceClient
    {
        private readonly ServiceConnection connection;

        public DocumentIntelligenceClient(Uri endpoint, AzureKeyCredential credential)
        {
            connection = new ServiceConnection(endpoint, credential);
        }

        /// <summary>Starts the analysis and, with WaitUntil.Completed, polls it until it ends.</summary>
        public async Task<Operation<AnalyzeResult>> AnalyzeDocumentAsync(WaitUntil waitUntil, string modelId, AnalyzeDocumentContent analyzeRequest, CancellationToken cancellationToken = default)
        {
            var body = new JObject();
            if (analyzeRequest.Base64Source != null) body["base64Source"] = Convert.ToBase64String(analyzeRequest.Base64Source.ToArray());
            if (analyzeRequest.UrlSource != null) body["urlSource"] = analyzeRequest.UrlSource.ToString();
            var request = new HttpRequestMessage(HttpMethod.Post, connection.Url("documentModels/" + modelId + ":analyze"))
            {
                Content = new StringContent(body.ToString(), Encoding.UTF8, "application/json")
            };
            // Only the Task.Delay between polls observes the cancellation token. This POST and the
            // status reads ignore it, unlike the SDK.
            var location = new Uri((string)(await connection.SendAsync(request).ConfigureAwait(false))["operationLocation"]);
            var operation = new AnalyzeOperation(connection, location);
            while (waitUntil == WaitUntil.Completed && !operation.HasCompleted)
            {
                await operation.UpdateStatusAsync(cancellationToken).ConfigureAwait(false);
                if (!operation.HasCompleted) await Task.Delay(500, cancellationToken).ConfigureAwait(false);
            }
            return operation;
        }
    }

    internal class AnalyzeOperation : Operation<AnalyzeResult>
    {
        private readonly ServiceConnection connection;
        private readonly Uri location;
        private AnalyzeResult value;
        private bool completed;

        public AnalyzeOperation(ServiceConnection connection, Uri location)
        {
            this.connection = connection;
            this.location = location;
        }

        public override string Id => location.Segments.Last();
        public override bool HasCompleted => completed;
        public override bool HasValue => value != null;
        public override AnalyzeResult Value => value ?? throw new InvalidOperationException("The operation has not completed.");
        /// <summary>
        /// Always null here, while the Azure SDK returns the last HTTP response. GetModel likewise
        /// wraps its value with no raw response.
        /// </summary>
        public override Response GetRawResponse() => null;

        public override Response UpdateStatus(CancellationToken cancellationToken = default)
        {
            var status = connection.Get(location);
            switch ((string)status["status"])
            {
                case "succeeded":
                    value = new AnalyzeResult((JObject)status["analyzeResult"]);
                    completed = true;
                    break;
                case "failed":
                case "canceled":
                    completed = true;
                    throw new RequestFailedException(0, "Analysis " + status["status"] + ": " + status["error"]?["message"]);
            }
            return null;
        }

        public override ValueTask<Response> UpdateStatusAsync(CancellationToken cancellationToken = default)
        {
            // The status request runs synchronously and blocks the calling thread, and the token
            // is ignored, unlike the SDK's asynchronous call.
            return new ValueTask<Response>(UpdateStatus(cancellationToken));
        }
    }

    public class DocumentIntelligenceAdministrationClient
    {
        private readonly ServiceConnection connection;

        public DocumentIntelligenceAdministrationClient(Uri endpoint, AzureKeyCredential credential)
        {
            connection = new ServiceConnection(endpoint, credential);
        }

        /// <summary>
        /// Every page is fetched at once by following nextLink, and all are returned as a single
        /// page. The SDK's Pageable requests pages lazily as it is enumerated. The token is
        /// ignored.
        /// </summary>
        public Pageable<DocumentModelDetails> GetModels(CancellationToken cancellationToken = default)
        {
            var models = new List<DocumentModelDetails>();
            for (var url = connection.Url("documentModels"); url != null;)
            {
                var page = connection.Get(url);
                models.AddRange(page["value"].Select(m => new DocumentModelDetails((JObject)m)));
                url = page["nextLink"] != null ? new Uri((string)page["nextLink"]) : null;
            }
            return Pageable<DocumentModelDetails>.FromPages(new[] { Page<DocumentModelDetails>.FromValues(models, null, null) });
        }

        public Response<DocumentModelDetails> GetModel(string modelId, CancellationToken cancellationToken = default)
        {
            return Response.FromValue(new DocumentModelDetails(connection.Get(connection.Url("documentModels/" + modelId))), null);
        }
    }
}
