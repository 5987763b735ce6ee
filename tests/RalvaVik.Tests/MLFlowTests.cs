/*
 * Runs the MLflow action agent against a local server that plays three roles: the model registry,
 * the run store and the scoring endpoint. Two instance flags choose which version list the
 * registry search returns. The handler reads them on every request, so a test can change them
 * while the agent is running. Scoring computes quality = alcohol * 10 + acidity, so each expected
 * number follows directly from the event values.
 */
using System;
using System.Linq;
using System.Threading;
using AgentHost;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class MLFlowTests
    {
        /// <summary>
        /// xUnit builds a new class instance for each test, so both flags start false in every
        /// test. stagedListedFirst is checked before promoted.
        /// </summary>
        private bool promoted, stagedListedFirst;

        /// <summary>An MLflow-like stand-in: a registry holding model "wine" (version 2 in Production,
        /// or once promoted version 3 with version 2 moved to Staging, listed after version 3 or,
        /// with stagedListedFirst, before it), runs with a logged signature, and a model server
        /// scoring quality = alcohol * 10 + acidity.</summary>
        private StandIn MLflow() => new StandIn((request, body) =>
        {
            var path = request.Url.AbsolutePath;
            if (path == "/api/2.0/mlflow/registered-models/search")
            {
                // The run ids r1 to r3 in these lists are what runs/get later receives as run_id
                // and echoes back in the history tag.
                var versions = stagedListedFirst
                    ? "[{'version': '2', 'run_id': 'r2', 'current_stage': 'Staging', 'status': 'READY', 'last_updated_timestamp': 2}, {'version': '3', 'run_id': 'r3', 'current_stage': 'Production', 'status': 'READY', 'last_updated_timestamp': 3}]"
                    : promoted
                    ? "[{'version': '3', 'run_id': 'r3', 'current_stage': 'Production', 'status': 'READY', 'last_updated_timestamp': 3}, {'version': '2', 'run_id': 'r2', 'current_stage': 'Staging', 'status': 'READY', 'last_updated_timestamp': 2}]"
                    : "[{'version': '1', 'run_id': 'r1', 'current_stage': 'Archived', 'status': 'READY', 'last_updated_timestamp': 1}, {'version': '2', 'run_id': 'r2', 'current_stage': 'Production', 'status': 'READY', 'last_updated_timestamp': 2}]";
                return (200, "{'registered_models': [{'name': 'wine', 'latest_versions': " + versions + "}]}");
            }
            if (path == "/api/2.0/mlflow/runs/get")
            {
                // The signature has double inputs alcohol and acidity and a double output quality.
                // It is stored as JSON text inside the history, which is itself JSON text held in
                // a tag value.
                var signature = new JObject { ["inputs"] = "[{\"name\": \"alcohol\", \"type\": \"double\"}, {\"name\": \"acidity\", \"type\": \"double\"}]", ["outputs"] = "[{\"name\": \"quality\", \"type\": \"double\"}]" };
                var history = new JArray(new JObject { ["run_id"] = request.QueryString["run_id"], ["signature"] = signature });
                return (200, new JObject { ["run"] = new JObject { ["data"] = new JObject { ["tags"] = new JArray(new JObject { ["key"] = "mlflow.log-model.history", ["value"] = history.ToString() }) } } }.ToString());
            }
            if (path == "/invocations")
            {
                // Columns are looked up by name, so the agent may send them in any order. For
                // example, the row [1.2, 0.5] under alcohol and acidity scores 12.5.
                var frame = JObject.Parse(body)["dataframe_split"];
                var columns = frame["columns"].Select(c => (string)c).ToList();
                return (200, new JObject { ["predictions"] = new JArray(frame["data"].Select(r => (double)r[columns.IndexOf("alcohol")] * 10 + (double)r[columns.IndexOf("acidity")])) }.ToString());
            }
            return (404, "");
        });

        /// <summary>
        /// The Model setting names model wine at run r2, and the Stage setting names Production.
        /// Registry and scoring calls both go to the one server. The default parents give Alc and
        /// Acid as doubles, and one batch of two events is attached.
        /// </summary>
        private static JObject Wine(string url, string parents = "Alc:Double,Acid:Double") => Job("RalvaVik.MLFlow.MLFlowActionAgent, RalvaVikMLFlow", new JArray(
            Setting("CheckBox", "UseVariables", false), Setting("TextBox", "ApiUrl", url), Setting("TextBox", "RuntimeUrl", url),
            Setting("DropDown", "Stage", "Production"), Setting("DropDown", "Model", "{\"name\": \"wine\", \"runId\": \"r2\"}"), Setting("TextBox", "VersionPollInterval", "1")),
            parents, new[] { new[] { new { Alc = 1.2, Acid = 0.5 }, new { Alc = 0.9, Acid = 0.25 } } });

        [Fact]
        public void Scores_a_batch_on_the_model_version_in_the_stage()
        {
            using (var mlflow = MLflow())
            {
                var run = Run(Wine(mlflow.Url));

                Assert.Empty(run.ValidationMessages);
                // 12.5 = 1.2 * 10 + 0.5 and 9.25 = 0.9 * 10 + 0.25, which holds when Alc is sent
                // as alcohol and Acid as acidity. Each event keeps its own fields and gains the
                // version it was scored on.
                Assert.Equal("[{\"Alc\":1.2,\"Acid\":0.5,\"ModelVersion\":\"2\",\"quality\":12.5},{\"Alc\":0.9,\"Acid\":0.25,\"ModelVersion\":\"2\",\"quality\":9.25}]", run.Output().ToString(Newtonsoft.Json.Formatting.None));
            }
        }

        [Fact]
        public void Polls_the_registry_and_labels_later_batches_with_the_new_version()
        {
            using (var mlflow = MLflow())
            {
                var run = new AgentRun(Wine(mlflow.Url));
                // Start begins the agent without running it to completion, so the registry can
                // change while the agent waits for events.
                run.Start();
                promoted = true;
                // The pause gives the registry poll, set to 1 by VersionPollInterval, time to see
                // version 3 in Production before the event arrives.
                Thread.Sleep(2500);
                run.Receive(JArray.Parse("[{\"Alc\": 1.0, \"Acid\": 0.0}]"));
                run.Stop();

                // Single shows that only the received event was published.
                Assert.Equal("3", (string)run.Output().Single()["ModelVersion"]);
                Assert.Empty(run.Errors);
            }
        }

        [Fact]
        public void Starts_on_the_version_in_the_stage_when_the_configured_run_left_it_and_is_listed_first()
        {
            // This is set before the server is created. The list then shows version 2 (run r2, the
            // configured run) in Staging first, followed by version 3 in Production.
            stagedListedFirst = true;
            using (var mlflow = MLflow())
            {
                var run = Run(Wine(mlflow.Url));

                // Both events carry version 3, so the agent follows the stage rather than the
                // configured run.
                Assert.Equal(new[] { "3", "3" }, run.Output().Select(e => (string)e["ModelVersion"]));
                Assert.Empty(run.Errors);
            }
        }

        [Fact]
        public void Validate_reports_parent_fields_whose_types_do_not_fit_the_model_inputs()
        {
            using (var mlflow = MLflow())
            {
                var run = new AgentRun(Wine(mlflow.Url, "Alc:String,Acid:Double"));
                // With Alc typed String against a double model input, Start returns false and
                // nothing runs.
                Assert.False(run.Start());

                Assert.Equal(new[] { "Error 1: Model does not have input Alc (String)" }, run.ValidationMessages);
            }
        }
    }
}
