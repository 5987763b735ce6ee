/*
 * Runs the REST API action agent and context provider against a local service described by a small
 * OpenAPI document. Template assembles the common settings, and each test appends its own auth
 * settings. The service echoes the credential it received in the auth field, so every auth type
 * can be checked from the response. Service.Requests shows the exact method, path, query and body
 * the agent produced.
 */
using System;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class RestApiTests
    {
        /// <summary>
        /// The document has one operation, PriceOrder, which posts to /orders/{id} with a path id,
        /// a query currency and an Order body holding qty. It answers with a Quote whose lines
        /// array holds Line objects with sku.
        /// </summary>
        private const string Metadata = @"{ 'openapi': '3.0.1', 'paths': { '/orders/{id}': { 'post': { 'operationId': 'PriceOrder',
            'parameters': [ { 'name': 'id', 'in': 'path', 'schema': { 'type': 'integer' } }, { 'name': 'currency', 'in': 'query', 'schema': { 'type': 'string' } } ],
            'requestBody': { 'content': { 'application/json': { 'schema': { '$ref': '#/components/schemas/Order' } } } },
            'responses': { '200': { 'content': { 'application/json': { 'schema': { '$ref': '#/components/schemas/Quote' } } } } } } } },
          'components': { 'schemas': {
            'Order': { 'type': 'object', 'properties': { 'qty': { 'type': 'integer' } } },
            'Quote': { 'type': 'object', 'properties': { 'total': { 'type': 'number' }, 'auth': { 'type': 'string' }, 'lines': { 'type': 'array', 'items': { '$ref': '#/components/schemas/Line' } } } },
            'Line': { 'type': 'object', 'properties': { 'sku': { 'type': 'string' } } } } } }";

        /// <summary>Prices an order from what it is sent and echoes the credentials it saw; also
        /// hands out tokens at /login, /token and /oauth2.</summary>
        private static StandIn Service() => new StandIn((request, body) =>
        {
            switch (request.Url.AbsolutePath)
            {
                // The three token endpoints are answered before the credential check, so login
                // calls need no credential.
                case "/login": return (200, "{'data': {'token': 'login-1'}}");
                // /token answers only a form body that carries client_secret=s3.
                case "/token": return body.Contains("client_secret=s3") ? (200, "{'access_token': 'oauth-1', 'token_type': 'Bearer', 'expires_in': 3600}") : (401, "");
                case "/oauth2": return (200, "{'idToken': 'boon-1', 'expiresIn': '3600'}");
            }
            // Authorization wins over X-Key, and a call with neither gets 401.
            var auth = request.Headers["Authorization"] ?? request.Headers["X-Key"];
            if (auth == null) return (401, "");
            // The body must be JSON with an integer qty. total is qty * 2.5, so qty 3 gives 7.5,
            // and the two lines A and B always follow.
            var qty = (int)JObject.Parse(body)["qty"];
            return (200, new JObject { ["total"] = qty * 2.5, ["auth"] = auth, ["lines"] = new JArray(new JObject { ["sku"] = "A" }, new JObject { ["sku"] = "B" }) }.ToString());
        });

        /// <summary>
        /// The action agent maps id and qty from the event fields OrderId and Qty and reads its
        /// result as a Quote. Any other agent uses a fixed id 42 and qty 2 and reads the Line rows.
        /// Extra settings are appended after these.
        /// </summary>
        private static JArray Template(string baseUrl, string agent, params JObject[] more) => new JArray(new[]
        {
            Setting("TextBox", "BaseUrl", baseUrl), Upload("MetadataFile", "orders.json", Metadata), Setting("DropDown", "Operation", "PriceOrder"),
            Setting("DropDown", "ResultEntity", agent == "ActionAgent" ? "Quote" : "Line"), Setting("CheckBox", "UseAuth", true),
            Setting("Grid", "InputsGrid1", agent == "ActionAgent" ? "[{'ParamName': 'id', 'ParamMap': 'OrderId'}, {'ParamName': 'currency', 'ParamValue': 'EUR'}]" : "[{'ParamName': 'id', 'ParamValue': '42'}, {'ParamName': 'currency', 'ParamValue': 'EUR'}]"),
            Setting("Grid", "InputsGrid2", agent == "ActionAgent" ? "[{'ParamName': 'qty', 'ParamMap': 'Qty'}]" : "[{'ParamName': 'qty', 'ParamValue': '2'}]")
        }.Concat(more));

        [Fact]
        public void Action_agent_calls_the_operation_per_event_and_merges_the_result()
        {
            using (var service = Service())
            {
                var run = Run(Job("RalvaVik.RestApi.ActionAgent, RalvaVikRestApi",
                    Template(service.Url, "ActionAgent", Setting("DropDown", "AuthType", "Basic"), Setting("TextBox", "Username", "u"), Setting("TextBox", "Password", "p")),
                    "OrderId:Long,Qty:Int", new[] { new[] { new { OrderId = 42, Qty = 3 } } }));

                var result = (JObject)run.Output().Single();
                Assert.Empty(run.ValidationMessages);
                // 3 * 2.5 = 7.5, and the event's OrderId is merged into the result.
                Assert.Equal(7.5, (double)result["total"]);
                Assert.Equal(42, (int)result["OrderId"]);
                // Basic auth is the Base64 of "u:p" after "Basic ".
                Assert.Equal("Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes("u:p")), (string)result["auth"]);
                // OrderId 42 fills the path, the fixed EUR goes into the query, and Qty becomes
                // the JSON body.
                Assert.StartsWith("POST /orders/42?currency=EUR {\"qty\":3}", service.Requests.Single());
            }
        }

        [Fact]
        public void Action_agent_sends_an_empty_value_for_a_mapped_field_the_event_lacks()
        {
            using (var service = Service())
            {
                // The appended InputsGrid1 maps currency to Currency, and the request shows that
                // this grid was used rather than the template's row.
                var run = Run(Job("RalvaVik.RestApi.ActionAgent, RalvaVikRestApi",
                    Template(service.Url, "ActionAgent", Setting("DropDown", "AuthType", "Bearer"), Setting("TextBox", "BearerToken", "t-1"),
                        Setting("Grid", "InputsGrid1", "[{'ParamName': 'id', 'ParamMap': 'OrderId'}, {'ParamName': 'currency', 'ParamMap': 'Currency'}]")),
                    "OrderId:Long,Qty:Int,Currency:String", new[] { new[] { new { OrderId = 42, Qty = 3 } } }));

                Assert.Equal(7.5, (double)run.Output().Single()["total"]);
                // The event has no Currency, yet currency is still sent, with nothing after '='.
                Assert.StartsWith("POST /orders/42?currency= {\"qty\":3}", service.Requests.Single());
            }
        }

        [Theory]
        [InlineData("Bearer", "BearerToken", "t-1", "Bearer t-1")]
        [InlineData("CustomHeader", "CustomHeaderValue", "k-1", "k-1")]
        [InlineData("CustomHeader", "UseCustomHeaderRest", "true", "login-1")]
        [InlineData("OAuth", "ClientSecret", "s3", "Bearer oauth-1")]
        [InlineData("BoonAmber", "Password", "p", "Bearer boon-1")]
        public void Each_auth_type_reaches_the_service_with_its_credentials(string authType, string key, string value, string expected)
        {
            using (var service = Service())
            {
                var run = Run(Job("RalvaVik.RestApi.ActionAgent, RalvaVikRestApi",
                    Template(service.Url, "ActionAgent", Setting("DropDown", "AuthType", authType), Setting("TextBox", key, value),
                        Setting("TextBox", "Username", "u"), Setting("TextBox", "CustomHeaderKey", "X-Key"),
                        Setting("TextBox", "CustomHeaderRestUrl", service.Url + "login"), Setting("TextBox", "CustomHeaderRestBody", "{}"), Setting("TextBox", "CustomHeaderRestJPath", "data.token"),
                        Setting("TextBox", "AuthEndpoint", service.Url + "token"), Setting("TextBox", "ClientId", "c"), Setting("TextBox", "Scope", "api"), Setting("TextBox", "Accept", "application/json")),
                    "OrderId:Long,Qty:Int", new[] { new[] { new { OrderId = 1, Qty = 2 } }, new[] { new { OrderId = 2, Qty = 4 } } }));

                // Both batches reach the service with the same credential.
                Assert.Equal(new[] { expected, expected }, run.Output().Select(o => (string)o["auth"]));
            }
        }

        [Fact]
        public void Context_provider_publishes_the_rows_of_the_result_entity_on_each_poll()
        {
            using (var service = Service())
            {
                var job = Job("RalvaVik.RestApi.ContextProvider, RalvaVikRestApi",
                    Template(service.Url, "ContextProvider", Setting("DropDown", "AuthType", "Bearer"), Setting("TextBox", "BearerToken", "t-1")));
                // Two polls, each fetching the fixed id 42 and publishing the two Line rows.
                job["Polls"] = 2;

                var run = Run(job);

                Assert.Equal(new[] { "A", "B", "A", "B" }, run.Output().Select(o => (string)o["sku"]));
            }
        }

        [Fact]
        public void Context_provider_logs_in_at_the_endpoint_and_with_the_body_named_by_variables()
        {
            using (var service = Service())
            {
                var job = Job("RalvaVik.RestApi.ContextProvider, RalvaVikRestApi",
                    Template(service.Url, "ContextProvider", Setting("DropDown", "AuthType", "CustomHeader"), Setting("CheckBox", "UseVariables", true),
                        Setting("VariableBox", "vBaseUrl", "Base"), Setting("VariableBox", "vCustomHeaderKey", "Key"), Setting("CheckBox", "UseCustomHeaderRest", true),
                        Setting("VariableBox", "CustomHeaderRestUrlVar", "LoginUrl"), Setting("VariableBox", "CustomHeaderRestBodyVar", "LoginBody"), Setting("TextBox", "CustomHeaderRestJPath", "data.token")));
                // The settings' variable names resolve against these job Variables: the base URL,
                // the header key, the login URL and the login body.
                job["Variables"] = new JObject { ["Base"] = service.Url, ["Key"] = "X-Key", ["LoginUrl"] = service.Url + "login", ["LoginBody"] = "{'user': 'u'}" };
                job["Polls"] = 1;

                var run = Run(job);

                Assert.Equal(new[] { "A", "B" }, run.Output().Select(o => (string)o["sku"]));
                // The login request is the first call, and its body is the variable's text sent
                // exactly as given.
                Assert.Equal("POST /login {'user': 'u'}", service.Requests.First());
            }
        }

        [Fact]
        public void Validate_lists_the_missing_settings_of_the_auth_type()
        {
            // With OAuth chosen and nothing else given, Validate lists every missing setting in
            // order. 30 is outside the 1 to 24 hour range.
            var errors = new RalvaVik.RestApi.ActionAgent().Validate(new System.Collections.Generic.Dictionary<string, string> { ["UseAuth"] = "true", ["AuthType"] = "OAuth", ["RefreshClientTokenInterval"] = "30" });

            Assert.Equal(new[] { "Base Url is not specified", "Metadata File is not specified", "Authentication endpoint is not specified", "Client Id is not specified",
                "ClientSecret is not specified", "Scope is not specified", "Operation is not specified", "RefreshClientTokenInterval should be within 1 to 24 hours" }, errors);
        }

        [Fact]
        public void Template_offers_the_operations_and_one_inputs_grid_per_input_table()
        {
            var agent = new RalvaVik.RestApi.ContextProvider();

            // The template is filled from the uploaded metadata and the chosen operation.
            var settings = XMIoT.Framework.Settings.Settings.Parse(agent.GetConfigurationTemplate(Component("RalvaVik.RestApi.ContextProvider"), new System.Collections.Generic.Dictionary<string, string>
            {
                ["MetadataFile"] = Upload("MetadataFile", "orders.json", Metadata)["Value"].ToString(), ["Operation"] = "PriceOrder"
            }));

            Assert.Equal("PriceOrder", settings.Find<XMIoT.Framework.Settings.DropDown>("Operation").Options.Single().ValueMemeber);
            // ResultEntity offers Quote and Line, the schemas reachable from the operation's
            // response. Order appears only in the request body and is not offered.
            Assert.Equal(new[] { "Quote", "Line" }, settings.Find<XMIoT.Framework.Settings.DropDown>("ResultEntity").Options.Select(o => o.ValueMemeber));
            // InputsGrid1 holds the path and query parameters and InputsGrid2 holds the body
            // fields. InputsGrid3 is hidden because the operation has only those two input tables.
            Assert.Equal("Parameters", settings.Find("InputsGrid1").Caption);
            Assert.Equal("qty", settings.Find<XMIoT.Framework.Settings.Grid>("InputsGrid2").Rows.Single()["ParamName"]);
            Assert.False(settings.Find("InputsGrid3").Visible);
        }
    }
}
