// Stands in for the MLflow REST client MLFlow.Api: the tracking/registry calls (MLFlowApi) and the
// model-serving call (InvocationAPI) the agents make, against the server at the given address.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Runtime.Serialization;
using System.Text;
using System.Threading.Tasks;
using MLFlow.Api.Models.ModelVersions;
using MLFlow.Api.RegisteredModels;
using MLFlow.Api.Runs;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace MLFlow.Api
{
    public class MLFlowApi
    {
        private readonly Uri server;
        private static readonly HttpClient http = new HttpClient();

        public MLFlowApi(Uri server) { this.server = server; }

        /// <summary>Registered models, all of them or only the one with the given name.</summary>
        public async Task<SearchRegisteredModelsResponse> SearchRegisteredModelsAsync(string name = null)
        {
            var query = name == null ? "" : "?filter=" + Uri.EscapeDataString("name='" + name.Replace("'", "\\'") + "'");
            return (await GetAsync("api/2.0/mlflow/registered-models/search" + query).ConfigureAwait(false)).ToObject<SearchRegisteredModelsResponse>();
        }

        public async Task<GetRunResponse> GetRunAsync(string runId)
        {
            return (await GetAsync("api/2.0/mlflow/runs/get?run_id=" + Uri.EscapeDataString(runId)).ConfigureAwait(false)).ToObject<GetRunResponse>();
        }

        private async Task<JObject> GetAsync(string path)
        {
            using (var response = await http.GetAsync(new Uri(server, path)).ConfigureAwait(false))
            {
                var text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                if (!response.IsSuccessStatusCode) throw new HttpRequestException("MLflow answered " + (int)response.StatusCode + ": " + text);
                return JObject.Parse(text);
            }
        }
    }

    public class InvocationAPI
    {
        private readonly Uri server;
        private static readonly HttpClient http = new HttpClient();

        public InvocationAPI(Uri server) { this.server = server; }

        /// <summary>Scores the rows (in column order) on the served model; the answer holds "predictions".</summary>
        public async Task<JObject> InvokeModelAsync(IEnumerable<string> columns, List<object[]> data)
        {
            var body = new JObject { ["dataframe_split"] = new JObject { ["columns"] = new JArray(columns), ["data"] = JArray.FromObject(data) } };
            using (var response = await http.PostAsync(new Uri(server, "invocations"), new StringContent(body.ToString(Formatting.None), Encoding.UTF8, "application/json")).ConfigureAwait(false))
            {
                var text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                if (!response.IsSuccessStatusCode) throw new HttpRequestException("Model server answered " + (int)response.StatusCode + ": " + text);
                return JObject.Parse(text);
            }
        }
    }
}

namespace MLFlow.Api.RegisteredModels
{
    public class SearchRegisteredModelsResponse
    {
        [JsonProperty("registered_models")]
        public List<RegisteredModel> RegisteredModels { get; set; }
    }

    public class RegisteredModel
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("latest_versions")]
        public List<ModelVersion> LatestVersions { get; set; }
    }
}

namespace MLFlow.Api.Models.ModelVersions
{
    public class ModelVersion
    {
        [JsonProperty("version")]
        public string Version { get; set; }

        [JsonProperty("run_id")]
        public string RunId { get; set; }

        [JsonProperty("current_stage")]
        public string CurrentStage { get; set; }

        [JsonProperty("status")]
        public ModelVersionStatus Status { get; set; }

        [JsonProperty("last_updated_timestamp")]
        public long LastUpdatedTimestamp { get; set; }
    }

    [JsonConverter(typeof(Newtonsoft.Json.Converters.StringEnumConverter))]
    public enum ModelVersionStatus
    {
        [EnumMember(Value = "PENDING_REGISTRATION")] PendingRegistration,
        [EnumMember(Value = "FAILED_REGISTRATION")] FailedRegistration,
        [EnumMember(Value = "READY")] Ready
    }
}

namespace MLFlow.Api.Runs
{
    public class GetRunResponse
    {
        [JsonProperty("run")]
        public Run Run { get; set; }
    }

    /// <summary>A run; its model signature comes from the "mlflow.log-model.history" tag.</summary>
    public class Run
    {
        [JsonProperty("data")]
        public JObject Data { get; set; }

        public JArray GetInputSchema() => Signature("inputs");

        public JArray GetOutputSchema() => Signature("outputs");

        private JArray Signature(string part)
        {
            var tag = Data?["tags"]?.FirstOrDefault(t => (string)t["key"] == "mlflow.log-model.history");
            var signature = tag == null ? null : JArray.Parse((string)tag["value"]).Select(m => m["signature"]).LastOrDefault(s => s != null && s.Type != JTokenType.Null);
            if (signature?[part] == null) throw new InvalidOperationException("The run has no model signature " + part + ".");
            return JArray.Parse((string)signature[part]);
        }
    }
}
