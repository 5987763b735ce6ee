/*
 * Calls a REST operation described by a metadata file and publishes its result rows as JSON.
 * Create loads the metadata into a Rest helper, stores the input and output DataSet schemas for
 * the configured operation and builds the RestClient. Poll fills one input row per input table
 * from the configured grids, sends the request through MakeRequest and flattens the result
 * entity's rows into a JArray published as "Output". Settings are read from config on every
 * property access, so with variables enabled each read asks the host through OnVariableRequest,
 * and secrets pass through OnDecryptRequest. GetOutputAttributes and Validate replace config with
 * the parameters they receive.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using RestSharp;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Text;
using XMIoT.Framework.Helpers;
using XMIoT.Framework.Settings;
using RalvaVik.RestApi.Enums;

namespace RalvaVik.RestApi
{
    public class ContextProvider : XMIoT.Framework.IAgent, XMIoT.Framework.IPollingAgent, XMIoT.Framework.IUsesVariable
    {
        /// <summary>
        /// Empty until Create or GetOutputAttributes fills them; Poll and MakeRequest work on
        /// clones, so the rows of each poll stay out of these stored schemas.
        /// </summary>
        DataSet dsInSchema = new DataSet();
        DataSet dsOutSchema = new DataSet();
        /// <summary>
        /// Replaced by Create, GetOutputAttributes and Validate; every property below reads from
        /// whichever configuration was set last.
        /// </summary>
        XMIoT.Framework.Configuration config;
        private Rest rest;
        private RestClient restClient;

        public long UniqueId { get; set; }
        public event EventHandler<XMIoT.Framework.OnPublishArgs> OnPublish;
        public event EventHandler<XMIoT.Framework.OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<XMIoT.Framework.OnVariableRequestArgs> OnVariableRequest;

        /// <summary>
        /// Anything that does not parse as a boolean, including a missing key, counts as false.
        /// When true, the settings below are looked up as host variables named by the "v…" keys;
        /// otherwise they come straight from config, with secrets decrypted.
        /// </summary>
        private bool UseVariables => bool.TryParse(config["UseVariables"], out var use) && use;
        private string BaseUrl => UseVariables ? GetVariableValue(config["vBaseUrl"]) : config["BaseUrl"];
        private string MetadataFile => config["MetadataFile"];
        /// <summary>
        /// Any other value, including a missing key, maps to NotSpecified, which none of the auth
        /// checks in Validate handle.
        /// </summary>
        private AuthTypes AuthType 
            => config["AuthType"] switch
            {
                "Basic" => AuthTypes.Basic,
                "Bearer" => AuthTypes.Bearer,
                "CustomHeader" => AuthTypes.CustomHeader,
                _ => AuthTypes.NotSpecified
            };
        private string Username => UseVariables ? GetVariableValue(config["vUsername"]) : config["Username"];
        private string Password => UseVariables ? GetVariableValue(config["vPassword"], true) : decrypt(config["Password"]);
        private string BearerToken => UseVariables ? GetVariableValue(config["vBearerToken"], true) : decrypt(config["BearerToken"]);
        private string CustomHeaderKey => UseVariables ? GetVariableValue(config["vCustomHeaderKey"]) : config["CustomHeaderKey"];
        private string CustomHeaderValue => UseVariables ? GetVariableValue(config["vCustomHeaderValue"], true) : decrypt(config["CustomHeaderValue"]);
        private bool UseCustomHeaderRest => bool.TryParse(config["UseCustomHeaderRest"], out var use) && use;
        /// <summary>
        /// A blank or missing value falls back to "POST".
        /// </summary>
        private string CustomHeaderRestMethod => !string.IsNullOrWhiteSpace(config["CustomHeaderRestMethod"]) ? config["CustomHeaderRestMethod"] : "POST";
        /// <summary>
        /// With variables enabled, the URL and body use the "…Var" keys rather than the "v…" keys
        /// the other settings use.
        /// </summary>
        private string CustomHeaderRestUrl => UseVariables ? CustomHeaderRestUrlVar : config["CustomHeaderRestUrl"];
        private string CustomHeaderRestUrlVar => GetVariableValue(config["CustomHeaderRestUrlVar"]);
        private string CustomHeaderRestBody => UseVariables ? CustomHeaderRestBodyVar : decrypt(config["CustomHeaderRestBody"]);
        private string CustomHeaderRestBodyVar => GetVariableValue(config["CustomHeaderRestBodyVar"], true);
        private string CustomHeaderRestJPath => config["CustomHeaderRestJPath"];
        private string Operation => config["Operation"];
        private string ResultEntity => config["ResultEntity"];
        private string ResultJPath => config["ResultJPath"];
        private bool UseAuth => bool.TryParse(config["UseAuth"], out var use) && use;


        /// <summary>
        /// Raises OnDecryptRequest and returns whatever the handler stored in DecryptedValue.
        /// </summary>
        private string decrypt(string value)
        {
            var args = new XMIoT.Framework.OnDecryptRequestArgs(value);
            this.OnDecryptRequest?.Invoke(this, args);

            return args.DecryptedValue;
        }

        /// <summary>
        /// Must run before Poll, because rest, restClient and both schemas are set here.
        /// Credentials are resolved once here and handed to the client; only the custom header
        /// value is later replaced, by MakeRequest.
        /// </summary>
        public void Create(XMIoT.Framework.Configuration configuration)
        {
            config = configuration;
            var metadataFile = XMIoT.Framework.Settings.File.Parse(config["MetadataFile"]);
            var metadata = Encoding.Default.GetString(metadataFile.Content);


            rest = new Rest(metadata, false);
            dsInSchema = rest.GetInputProperties(Operation);
            dsOutSchema = rest.GetOutputProperties(Operation);

            restClient = rest.GetRestClient(AuthType, Username, Password, BearerToken, CustomHeaderKey, CustomHeaderValue, "", "", "");
        }

        public void Destroy()
        {
        }

        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            return Rest.GetConfigurationTemplate(template, parameters, null);
        }

        /// <summary>
        /// The host's handler fills args.Value; with isEncrypted the value is then passed through
        /// decrypt.
        /// </summary>
        public string GetVariableValue(string variableName, bool isEncrypted = false)
        {
            var args = new XMIoT.Framework.OnVariableRequestArgs(variableName);
            this.OnVariableRequest?.Invoke(this, args);

            return isEncrypted ? decrypt(args.Value) : args.Value;
        }

        /// <summary>
        /// Lists only the columns of the table named by ResultEntity, keeping the first of any
        /// duplicate names. Returns an empty list when the metadata file has no content or no table
        /// matches. It also replaces rest and dsOutSchema as a side effect.
        /// </summary>
        public IEnumerable<XMIoT.Framework.Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            config = new XMIoT.Framework.Configuration() { Parameters = parameters };

            var outputs = new List<XMIoT.Framework.Attribute>();

            var metadataFile = XMIoT.Framework.Settings.File.Parse(config["MetadataFile"]);
            var operation = config["Operation"];
            var entity = config["ResultEntity"];

            if (metadataFile.Content != null)
            {
                var metadata = Encoding.Default.GetString(metadataFile.Content);

                rest = new Rest(metadata, false);
                dsOutSchema = rest.GetOutputProperties(operation);

                foreach (DataTable table in dsOutSchema.Tables)
                    if (table.TableName == entity)
                        foreach (DataColumn col in table.Columns)
                        {
                            var key = col.ColumnName;
                            var attribute = new XMIoT.Framework.Attribute(key, col.DataType.GetIoTType());
                            if (!outputs.Any(o => o.Name == key))
                                outputs.Add(attribute);
                        }
            }

            return outputs;
        }

        /// <summary>
        /// Sends one request per call and publishes the result, even when that result is an empty
        /// array.
        /// </summary>
        public void Poll()
        {
            JArray arrOut = new JArray();
            DataSet dsOut = new DataSet();

            // Clone copies tables and columns without rows, so each poll starts from the stored
            // input schema.
            DataSet dsIn = dsInSchema.Clone();

            foreach (DataTable table in dsIn.Tables)
            {
                table.Rows.Clear();

                var row = table.NewRow();
                foreach (DataColumn col in table.Columns)
                {
                    var colName = col.ColumnName;
                    // The table count is passed so GetColumnValue searches InputsGrid1 through
                    // InputsGrid{count}; a parameter with no grid value gets "".
                    row[colName] = Helpers.GetColumnValue(config, table.Columns, colName, dsIn.Tables.Count);
                }

                table.Rows.Add(row);
            }

            dsOut = MakeRequest(dsIn);

            // A blank ResultEntity, or one naming no returned table, leaves arrOut empty.
            if (!string.IsNullOrEmpty(ResultEntity))
                foreach (DataTable table in dsOut.Tables)
                    if (table.TableName == ResultEntity)
                        foreach (DataRow row in table.Rows)
                        {
                            JObject obj = new JObject();
                            foreach (DataColumn col in table.Columns)
                            {
                                var name = col.ColumnName;
                                // If a column name repeats, the first column's value is kept.
                                if (!obj.ContainsKey(name))
                                    obj.Add(new JProperty(name, row[name]));
                            }
                            arrOut.Add(obj);
                        }

            this.OnPublish?.Invoke(this, new XMIoT.Framework.OnPublishArgs(arrOut, "Output"));
        }

        /// <summary>
        /// With custom-header auth fetched over REST, the first call finds CustomHeaderValue null,
        /// fetches it and skips to the final request. Later calls try the request; if it fails with
        /// an "Unauthorized" message or an inner WebException, the header value is fetched again
        /// and the final request runs once more. Other exceptions propagate, and other auth modes
        /// go straight to the final request.
        /// </summary>
        DataSet MakeRequest(DataSet dsIn)
        {
            if (AuthType == AuthTypes.CustomHeader && UseCustomHeaderRest)
            {
                if (restClient.CustomHeaderValue == null)
                    restClient.CustomHeaderValue = Helpers.MakeCustomHeaderAuthRequest(CustomHeaderRestUrl, CustomHeaderRestMethod, CustomHeaderRestBody, CustomHeaderRestJPath);
                else
                {
                    try
                    {
                        // A blank ResultJPath selects the overload without a result path.
                        return string.IsNullOrWhiteSpace(ResultJPath) ?
                            rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl, null) :
                            rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl, null, ResultJPath);
                    }
                    catch (Exception exWeb) when (exWeb.Message == HttpStatusCode.Unauthorized.ToString())
                    {
                        restClient.CustomHeaderValue = Helpers.MakeCustomHeaderAuthRequest(CustomHeaderRestUrl, CustomHeaderRestMethod, CustomHeaderRestBody, CustomHeaderRestJPath);
                    }
                    catch (Exception exOther) when (exOther.InnerException is WebException)
                    {
                        restClient.CustomHeaderValue = Helpers.MakeCustomHeaderAuthRequest(CustomHeaderRestUrl, CustomHeaderRestMethod, CustomHeaderRestBody, CustomHeaderRestJPath);
                    }
                }
            }
            return string.IsNullOrWhiteSpace(ResultJPath) ?
                rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl, null) :
                rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl, null,ResultJPath);
        }

        public void Start()
        {
        }

        /// <summary>
        /// Returns one message per missing setting, or an empty array when none is missing. Auth
        /// settings are checked only when UseAuth is true, and only those the chosen auth type
        /// needs. With variables enabled, each check resolves its value through the host.
        /// </summary>
        public string[] Validate(IDictionary<string, string> parameters)
        {
            config = new XMIoT.Framework.Configuration() { Parameters = parameters };

            var validations = new List<string>();

            if (string.IsNullOrWhiteSpace(BaseUrl))
                validations.Add("Base Url is not specified");

            if (string.IsNullOrWhiteSpace(MetadataFile))
                validations.Add("Metadata File is not specified");

            if(UseAuth)
            {
                if(AuthType == AuthTypes.Basic)
                {
                    if (string.IsNullOrWhiteSpace(Username))
                        validations.Add("Username is not specified");

                    if (string.IsNullOrWhiteSpace(Password))
                        validations.Add("Password is not specified");
                }
                else if (AuthType == AuthTypes.Bearer)
                {
                    if (string.IsNullOrWhiteSpace(BearerToken))
                        validations.Add("Bearer Token is not specified");
                }
                else if(AuthType == AuthTypes.CustomHeader)
                {
                    if (string.IsNullOrWhiteSpace(CustomHeaderKey))
                        validations.Add("Custom Header Key is not specified");
                    if(UseCustomHeaderRest)
                    {
                        if (string.IsNullOrWhiteSpace(CustomHeaderRestUrl))
                            validations.Add("Custom Header Rest Url is not specified");
                        if (string.IsNullOrWhiteSpace(CustomHeaderRestBody))
                            validations.Add("Custom Header Rest Body is not specified");
                        if (string.IsNullOrWhiteSpace(CustomHeaderRestJPath))
                            validations.Add("Custom Header Rest JPath is not specified");
                    }
                    else
                    { 
                        if (string.IsNullOrWhiteSpace(CustomHeaderValue))
                            validations.Add("Custom Header Value is not specified");
                    }
                }
            }
            if (string.IsNullOrWhiteSpace(Operation))
                validations.Add("Operation is not specified");

            return validations.ToArray();
        }
    }
}
