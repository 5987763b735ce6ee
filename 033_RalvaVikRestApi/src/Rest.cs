/*
 * Loads an OpenAPI document, lists its operations, describes their inputs and outputs as DataSet
 * tables, and calls them. GetInputProperties and GetOutputProperties build the table layout from
 * the schemas. A caller fills the input tables and passes them, with an output DataSet of the
 * GetOutputProperties layout, to PerformOperation. That method builds the URL, query, headers and
 * body, sends through a RestClient and writes the JSON reply into those tables with Fill. The
 * parsed document is the only shared state, and Resolve reads $ref targets from it.
 * GetConfigurationTemplate uses the same methods to fill a settings form.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using RalvaVik.RestApi.Enums;

namespace RalvaVik.RestApi
{
    /// <summary>
    /// Reads an OpenAPI (3.x) metadata document and performs its operations, found by
    /// operationId. An operation's inputs are the table "Parameters" (path, query and header
    /// parameters) and one table for its JSON body; its outputs are one table per object schema of
    /// the success response, named after the schema.
    /// </summary>
    public class Rest
    {
        private readonly JObject metadata;

        /// <param name="metadata">The document's JSON, or its URL when fromUrl is true.</param>
        public Rest(string metadata, bool fromUrl)
        {
            // With fromUrl the document is downloaded once, here; the parsed JObject serves every
            // later lookup.
            this.metadata = JObject.Parse(fromUrl ? new WebClient().DownloadString(metadata) : metadata);
        }

        /// <summary>
        /// Walks every path and every method under it in document order; an operation without an
        /// operationId yields null.
        /// </summary>
        public IEnumerable<string> Operations =>
            metadata["paths"].Children<JProperty>().SelectMany(p => p.Value.Children<JProperty>()).Select(m => (string)m.Value["operationId"]);

        /// <summary>
        /// Linear search that returns the first match in document order, so a repeated operationId
        /// always resolves to its first occurrence.
        /// </summary>
        private (string Path, string Method, JToken Operation) Find(string operationId)
        {
            foreach (JProperty path in metadata["paths"].Children<JProperty>())
                foreach (JProperty method in path.Value.Children<JProperty>())
                    if ((string)method.Value["operationId"] == operationId)
                        return (path.Name, method.Name, method.Value);
            throw new Exception("Operation " + operationId + " is not in the metadata file");
        }

        public DataSet GetInputProperties(string operation)
        {
            var ds = new DataSet();
            var op = Find(operation).Operation;
            // Each declared parameter, whether path, query or header, becomes one column of a
            // single Parameters table typed by ClrType. No table is added when the list is absent
            // or empty.
            if (op["parameters"] is JArray parameters && parameters.Count > 0)
            {
                var table = ds.Tables.Add("Parameters");
                foreach (var p in parameters) table.Columns.Add((string)p["name"], ClrType(Resolve(p["schema"])));
            }
            var body = op.SelectToken("requestBody.content['application/json'].schema");
            // Only a JSON request body is read. nested is false, so object-valued body properties
            // get neither a column nor a table. The table is named after the body's $ref, e.g.
            // #/components/schemas/Pet gives Pet, or Body for an inline schema.
            if (body != null) AddTables(ds, SchemaName(body, "Body"), Resolve(body), false);
            return ds;
        }

        public DataSet GetOutputProperties(string operation)
        {
            var ds = new DataSet();
            var schema = ResponseSchema(Find(operation).Operation);
            // nested is true, so each object-valued property of the result gets its own table,
            // named as Fill will later look it up.
            if (schema != null) AddTables(ds, SchemaName(schema, "Result"), Resolve(schema), true);
            return ds;
        }

        public RestClient GetRestClient(AuthTypes authType, string username, string password, string bearerToken, string customHeaderKey, string customHeaderValue, string clientId, string clientSecret, string scope)
        {
            var client = new RestClient();
            // Basic encodes user:password as UTF-8 Base64, so a and b give "Basic YTpi". Auth
            // types other than the three handled here add nothing to the client.
            if (authType == AuthTypes.Basic)
                client.Headers["Authorization"] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(username + ":" + password));
            else if (authType == AuthTypes.Bearer)
                client.Headers["Authorization"] = "Bearer " + bearerToken;
            else if (authType == AuthTypes.CustomHeader)
            {
                client.CustomHeaderKey = customHeaderKey;
                // An empty value is stored as null, which Send reads as "leave the custom header
                // out".
                client.CustomHeaderValue = string.IsNullOrEmpty(customHeaderValue) ? null : customHeaderValue;
            }
            return client;
        }

        /// <summary>
        /// Calls the operation with the first row of each input table and fills dsOut from the
        /// response, starting at resultJPath when one is given.
        /// </summary>
        public DataSet PerformOperation(RestClient client, string operation, DataSet dsIn, DataSet dsOut, string baseUrl, IDictionary<string, string> headers = null, string resultJPath = null)
        {
            // path is reassigned below as path parameters are substituted into it.
            var (path, method, op) = Find(operation);
            var query = new List<string>();
            string body = null;
            // Works on a copy so that header parameters and the extra headers for this call do not
            // stay on the shared client.
            var sent = new RestClient { Headers = new Dictionary<string, string>(client.Headers), CustomHeaderKey = client.CustomHeaderKey, CustomHeaderValue = client.CustomHeaderValue };
            foreach (var h in headers ?? new Dictionary<string, string>()) sent.Headers[h.Key] = h.Value;
            foreach (DataTable table in dsIn.Tables)
            {
                // Only the first row of each table is used; an empty table contributes nothing.
                if (table.Rows.Count == 0) continue;
                var row = table.Rows[0];
                if (table.TableName == "Parameters" && op["parameters"] != null)
                {
                    foreach (var p in op["parameters"])
                    {
                        var name = (string)p["name"];
                        // DBNull is sent as an empty string. Invariant culture keeps 1.5 as 1.5
                        // whatever the machine's culture. row[name] throws if the table has no
                        // column for a declared parameter.
                        var value = row[name] == DBNull.Value ? "" : Convert.ToString(row[name], System.Globalization.CultureInfo.InvariantCulture);
                        switch ((string)p["in"])
                        {
                            // Values are percent-escaped: /users/{id} with id "a b" becomes
                            // /users/a%20b, and name q with value x&y is added to the query as
                            // q=x%26y.
                            case "path": path = path.Replace("{" + name + "}", Uri.EscapeDataString(value)); break;
                            case "query": query.Add(Uri.EscapeDataString(name) + "=" + Uri.EscapeDataString(value)); break;
                            case "header": sent.Headers[name] = value; break;
                        }
                    }
                }
                else
                {
                    // Every table other than Parameters becomes the JSON body, leaving out columns
                    // that hold DBNull. If several such tables have rows, the one processed last
                    // is the body sent.
                    var json = new JObject();
                    foreach (DataColumn c in table.Columns)
                        if (row[c] != DBNull.Value) json[c.ColumnName] = JToken.FromObject(row[c]);
                    body = json.ToString(Formatting.None);
                }
            }
            // Expects the OpenAPI path to start with '/': base h/api/ and path /pets give
            // h/api/pets.
            var url = baseUrl.TrimEnd('/') + path + (query.Count > 0 ? "?" + string.Join("&", query) : "");
            var response = sent.Send(url, method, body);
            // An empty reply is treated as an empty object, which adds one row of nulls when a
            // result schema exists.
            JToken result = string.IsNullOrWhiteSpace(response) ? new JObject() : JToken.Parse(response);
            // resultJPath picks the part of the reply that matches the schema; if it finds
            // nothing, dsOut is returned unfilled.
            if (!string.IsNullOrWhiteSpace(resultJPath)) result = result.SelectToken(resultJPath);
            var schema = ResponseSchema(op);
            // dsOut must already hold the tables built by GetOutputProperties, because Fill looks
            // them up by name and does not create them.
            if (schema != null && result != null) Fill(dsOut, SchemaName(schema, "Result"), Resolve(schema), result);
            return dsOut;
        }

        public OAuthToken GetOAuthToken(string authEndpoint, string clientId, string clientSecret, string scope)
        {
            // Client-credentials grant sent as a URL-encoded form, with each value
            // percent-escaped.
            var form = "grant_type=client_credentials&client_id=" + Uri.EscapeDataString(clientId) + "&client_secret=" + Uri.EscapeDataString(clientSecret) + "&scope=" + Uri.EscapeDataString(scope);
            var token = JsonConvert.DeserializeObject<OAuthToken>(Post(authEndpoint, form, "application/x-www-form-urlencoded"));
            // ExpiresIn counts seconds, so 3600 gives an ExpiryDate one hour after the UTC time
            // the reply arrived.
            token.ExpiryDate = DateTime.UtcNow.AddSeconds(token.ExpiresIn);
            return token;
        }

        public BoonOAuthToken GetBoonOAuthToken(string baseUrl, string username, string password)
        {
            var body = JsonConvert.SerializeObject(new BoonRequest { username = username, password = password });
            var token = JsonConvert.DeserializeObject<BoonOAuthToken>(Post(baseUrl.TrimEnd('/') + "/oauth2", body, "application/json"));
            // Here ExpiresIn is text. A value that does not parse gives 0, so the token counts as
            // expired at once.
            token.ExpiryDate = DateTime.UtcNow.AddSeconds(int.TryParse(token.ExpiresIn, out var s) ? s : 0);
            return token;
        }

        private static string Post(string url, string body, string contentType)
        {
            // UploadString sends a POST by default and returns the response body as a string.
            using (var web = new WebClient())
            {
                web.Headers[HttpRequestHeader.ContentType] = contentType;
                return web.UploadString(url, body);
            }
        }

        /// <summary>
        /// Fills the settings form: the operations of the uploaded metadata file, the result
        /// entities of the chosen one and one inputs grid per input table (rows keep their values
        /// by ParamName; ParamMap offers mapFields). Grids without a table are hidden.
        /// </summary>
        internal static string GetConfigurationTemplate(string template, IDictionary<string, string> parameters, IEnumerable<XMIoT.Framework.Attribute> mapFields)
        {
            // Saved values from parameters are applied before any options are rebuilt, so the
            // chosen operation can be read from the dropdown.
            var settings = XMIoT.Framework.Settings.Settings.Parse(template);
            new XMIoT.Framework.Settings.Populator(parameters, true).Populate(settings);
            var content = settings.Find<XMIoT.Framework.Settings.FileUpload>("MetadataFile")?.Value?.Content;
            var operation = settings.Find<XMIoT.Framework.Settings.DropDown>("Operation");
            // Without an uploaded metadata file or an Operation dropdown, the populated template
            // is returned unchanged.
            if (content == null || operation == null) return settings.ToString();
            var rest = new Rest(Encoding.Default.GetString(content), false);
            operation.Options = rest.Operations.Select(o => new XMIoT.Framework.Settings.Option { DisplayMemeber = o, ValueMemeber = o }).ToList();
            // Input tables are built only for an operation in the current file. A choice left over
            // from an earlier file gives an empty DataSet, which hides every grid.
            var dsIn = string.IsNullOrEmpty(operation.Value) || !rest.Operations.Contains(operation.Value) ? new DataSet() : rest.GetInputProperties(operation.Value);
            var entity = settings.Find<XMIoT.Framework.Settings.DropDown>("ResultEntity");
            if (entity != null && operation.Options.Any(o => o.ValueMemeber == operation.Value))
                entity.Options = rest.GetOutputProperties(operation.Value).Tables.Cast<DataTable>().Select(t => new XMIoT.Framework.Settings.Option { DisplayMemeber = t.TableName, ValueMemeber = t.TableName }).ToList();
            // Table i goes to grid InputsGrid(i+1). The loop stops at the first missing grid or
            // when the tables run out, so tables beyond the form's grids are not shown.
            for (int i = 0; i < dsIn.Tables.Count && settings.Find("InputsGrid" + (i + 1)) is XMIoT.Framework.Settings.Grid grid; i++)
            {
                var rows = grid.Rows.ToList();
                grid.Caption = dsIn.Tables[i].TableName;
                // Builds one row per table column. An existing row with the same ParamName keeps
                // its values and mapping, a new column gets a row holding only its name, and rows
                // for columns no longer in the schema are dropped.
                grid.Value = new JArray(dsIn.Tables[i].Columns.Cast<DataColumn>().Select(c =>
                    rows.FirstOrDefault(r => r["ParamName"]?.ToString() == c.ColumnName) is IDictionary<string, object> row ? JObject.FromObject(row) : new JObject { ["ParamName"] = c.ColumnName })).ToString();
                if (grid.Columns.Find("ParamMap") is XMIoT.Framework.Settings.DropDown map && mapFields != null)
                    map.Options = mapFields.Select(a => new XMIoT.Framework.Settings.Option { DisplayMemeber = a.Name, ValueMemeber = a.Name }).ToList();
            }
            Helpers.HideUnusedInputGrids(settings, dsIn);
            return settings.ToString();
        }

        private static JToken ResponseSchema(JToken op)
        {
            // Takes the first response whose code starts with 2, such as 200, 201 or 2XX, in
            // document order; only an application/json schema counts.
            var success = op["responses"]?.Children<JProperty>().FirstOrDefault(r => r.Name.StartsWith("2"));
            return success?.Value.SelectToken("content['application/json'].schema");
        }

        private JToken Resolve(JToken schema)
        {
            var reference = (string)schema?["$ref"];
            // Turns a local reference such as #/components/schemas/Pet into the path
            // components.schemas.Pet and looks it up in the document. A schema without $ref is
            // returned as is.
            return reference == null ? schema : metadata.SelectToken(reference.TrimStart('#', '/').Replace('/', '.'));
        }

        private static string SchemaName(JToken schema, string fallback)
        {
            var reference = (string)(schema["$ref"] ?? schema["items"]?["$ref"]);
            // For an array schema the name comes from its items, so an array of
            // #/components/schemas/Pet is also named Pet.
            return reference != null ? reference.Substring(reference.LastIndexOf('/') + 1) : fallback;
        }

        /// <summary>
        /// Arrays, objects and any schema with properties map to tables; every other schema maps to
        /// a column.
        /// </summary>
        private static bool IsTable(JToken schema) => (string)schema?["type"] == "array" || (string)schema?["type"] == "object" || schema?["properties"] != null;

        /// <summary>Adds a table for an object schema (or an array's items) and, when nested is
        /// true, tables for its object-valued properties.</summary>
        private void AddTables(DataSet ds, string name, JToken schema, bool nested)
        {
            // An array is described by its items, so a list of Pets gets the same table as a
            // single Pet.
            if ((string)schema["type"] == "array") schema = Resolve(schema["items"]);
            // A name already present is skipped. This stops schemas that refer to themselves from
            // recursing forever and gives a shared schema only one table.
            if (ds.Tables.Contains(name)) return;
            var table = ds.Tables.Add(name);
            foreach (JProperty p in schema["properties"]?.Children<JProperty>() ?? Enumerable.Empty<JProperty>())
            {
                var ps = Resolve(p.Value);
                if (!IsTable(ps)) table.Columns.Add(p.Name, ClrType(ps));
                else if (nested) AddTables(ds, SchemaName(p.Value, p.Name), ps, true);
            }
        }

        private void Fill(DataSet ds, string name, JToken schema, JToken value)
        {
            if ((string)schema["type"] == "array") schema = Resolve(schema["items"]);
            // A single object is treated as an array of one. Items that are not objects, such as
            // plain numbers in an array, add no row.
            foreach (var item in value is JArray array ? array.Children().ToArray() : new[] { value })
            {
                if (!(item is JObject obj)) continue;
                var table = ds.Tables[name];
                var row = table.NewRow();
                foreach (DataColumn c in table.Columns)
                    if (obj[c.ColumnName] is JValue v && v.Value != null) row[c] = v.ToObject(c.DataType);
                table.Rows.Add(row);
                foreach (JProperty p in schema["properties"]?.Children<JProperty>() ?? Enumerable.Empty<JProperty>())
                {
                    var ps = Resolve(p.Value);
                    // Object-valued properties that are present and not null are filled
                    // recursively into the table named by their schema.
                    if (IsTable(ps) && obj[p.Name] != null && obj[p.Name].Type != JTokenType.Null)
                        Fill(ds, SchemaName(p.Value, p.Name), ps, obj[p.Name]);
                }
            }
        }

        private static Type ClrType(JToken schema)
        {
            switch ((string)schema?["type"])
            {
                // An integer with format int32 maps to int and any other integer to long. A string
                // with format date-time maps to DateTime. Missing or unknown types fall back to
                // string.
                case "integer": return (string)schema["format"] == "int32" ? typeof(int) : typeof(long);
                case "number": return typeof(double);
                case "boolean": return typeof(bool);
                case "string": return (string)schema["format"] == "date-time" ? typeof(DateTime) : typeof(string);
                default: return typeof(string);
            }
        }
    }
}
