/*
 * Calls one REST operation for each incoming event and publishes the results. Create reads the
 * metadata file into a Rest helper, takes the input and output table schemas for the configured
 * Operation, builds the client and gets any first auth token, so it must run before Receive.
 * Receive fills one input row per table from event fields or constant values, and MakeRequest
 * renews the token or header before each call. Rows of the ResultEntity table are merged into
 * copies of the event before publishing. Validate and GetOutputAttributes replace the shared
 * config with the parameters passed to them.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using RestSharp;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using XMIoT.Framework;
using XMIoT.Framework.Helpers;
using XMIoT.Framework.Settings;
using RalvaVik.RestApi.Enums;

namespace RalvaVik.RestApi
{
	public class ActionAgent : XMIoT.Framework.IAgent, XMIoT.Framework.IReceivingAgent, XMIoT.Framework.IPublishesError, XMIoT.Framework.IUsesVariable
	{
		/// <summary>
		/// Set by Create, Validate or GetOutputAttributes, and read through the properties below on
		/// every access, so their values follow whichever of these ran last.
		/// </summary>
		private Configuration config;
		private DataSet dsInSchema = new DataSet();
		private DataSet dsOutSchema = new DataSet();
		private List<XMIoT.Framework.Attribute> parentOutputs;
		private Rest rest;
		private RestClient restClient;
		private OAuthToken authToken;
		private BoonOAuthToken boonAuthToken;
		/// <summary>
		/// Set only when GetToken fetches a new OAuth token, and compared with
		/// RefreshClientTokenInterval to decide when to fetch again; until then it holds
		/// DateTime.MinValue.
		/// </summary>
		private DateTime LastClientRefreshTimeStamp;
		private OAuthToken token { get; set; }
		private String MetadataFile { get => config["MetadataFile"]; }
		/// <summary>
		/// Maps the AuthType setting to the enum by exact, case-sensitive text; any other value,
		/// including a missing one, gives NotSpecified.
		/// </summary>
		private RalvaVik.RestApi.Enums.AuthTypes AuthType
		{
			get
			{
				switch (config["AuthType"])
				{
					case "Basic":
						return RalvaVik.RestApi.Enums.AuthTypes.Basic;
					case "Bearer":
						return RalvaVik.RestApi.Enums.AuthTypes.Bearer;
					case "CustomHeader":
						return RalvaVik.RestApi.Enums.AuthTypes.CustomHeader;
					case "OAuth":
						return RalvaVik.RestApi.Enums.AuthTypes.OAuth;
					case "BoonAmber":
						return RalvaVik.RestApi.Enums.AuthTypes.BoonAmber;
					default:
						return RalvaVik.RestApi.Enums.AuthTypes.NotSpecified;
				}
			}
		}
		/// <summary>
		/// When true, each connection setting below holds a variable name, and its value is
		/// resolved through OnVariableRequest at every read instead of being taken from the
		/// configuration.
		/// </summary>
		private bool UseVariables => bool.TryParse(config["UseVariables"], out var result) && result;
		private String BaseUrl => UseVariables ? GetVariableValue(config["vBaseUrl"]) : config["BaseUrl"];
		private String Username => UseVariables ? GetVariableValue(config["vUsername"]) : config["Username"];
		/// <summary>
		/// Secret settings are decrypted in both modes: a literal goes through decrypt, and a
		/// variable value goes through decrypt because GetVariableValue is called with isEncrypted
		/// true.
		/// </summary>
		private String Password => UseVariables ? GetVariableValue(config["vPassword"], true) : decrypt(config["Password"]);
		private String BearerToken => UseVariables ? GetVariableValue(config["vBearerToken"], true) : decrypt(config["BearerToken"]);
		private String CustomHeaderKey => UseVariables ? GetVariableValue(config["vCustomHeaderKey"]) : config["CustomHeaderKey"];
		private String CustomHeaderValue => UseVariables ? GetVariableValue(config["vCustomHeaderValue"], true) : decrypt(config["CustomHeaderValue"]);
		private bool UseCustomHeaderRest => bool.TryParse(config["UseCustomHeaderRest"], out bool b) ? b : false;
		private String CustomHeaderRestMethod => String.IsNullOrWhiteSpace(config["CustomHeaderRestMethod"]) ? "POST" : config["CustomHeaderRestMethod"];
		/// <summary>
		/// Unlike the other settings, the variable forms of the custom header request URL and body
		/// are read from keys ending in "Var" rather than keys starting with "v".
		/// </summary>
		private String CustomHeaderRestUrl => UseVariables ? CustomHeaderRestUrlVar : config["CustomHeaderRestUrl"];
		private String CustomHeaderRestUrlVar => GetVariableValue(config["CustomHeaderRestUrlVar"]);
		private String CustomHeaderRestBody => UseVariables ? CustomHeaderRestBodyVar : decrypt(config["CustomHeaderRestBody"]);
		private String CustomHeaderRestBodyVar => GetVariableValue(config["CustomHeaderRestBodyVar"], true);
		private String CustomHeaderRestJPath => config["CustomHeaderRestJPath"];
		private String Operation => config["Operation"];
		private String ResultEntity => config["ResultEntity"];
		private String ResultJPath => config["ResultJPath"];
		private String AuthEndpoint => UseVariables ? GetVariableValue(config["vAuthEndpoint"]) : config["AuthEndpoint"];
		private String ClientId => UseVariables ? GetVariableValue(config["vClientId"]) : config["ClientId"];
		private String ClientSecret => UseVariables ? GetVariableValue(config["vClientSecret"]) : config["ClientSecret"];
		private String Scope => UseVariables ? GetVariableValue(config["vScope"]) : config["Scope"];
		private String Accept => UseVariables ? GetVariableValue(config["vAccept"]) : config["Accept"];
		/// <summary>
		/// A missing or non-numeric value gives 1 hour; Validate accepts only 1 to 24.
		/// </summary>
		private int RefreshClientTokenInterval => int.TryParse(config["RefreshClientTokenInterval"], out int res) ? res : 1;
		private bool UseAuth
		{
			get
			{
				bool useAuth = false;
				bool.TryParse(config["UseAuth"], out useAuth);
				return useAuth;
			}
		}

		public long UniqueId { get; set; }

		public event EventHandler<OnPublishArgs> OnPublish;
		public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
		public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
		public event EventHandler<OnErrorArgs> OnPublishError;
		public event EventHandler<OnVariableRequestArgs> OnVariableRequest;

		/// <summary>
		/// The host fills DecryptedValue when it handles the event, and that value is returned.
		/// </summary>
		private string decrypt(string value)
		{
			var decryptArgs = new OnDecryptRequestArgs(value);
			OnDecryptRequest?.Invoke(this, decryptArgs);
			return decryptArgs.DecryptedValue;
		}

		/// <summary>
		/// Asks the host once for the attributes the parent sends to the "Input" endpoint and
		/// caches them for the life of the agent.
		/// </summary>
		private List<XMIoT.Framework.Attribute> ParentOutputs
		{
			get
			{
				if (parentOutputs == null)
				{
					var requestArgs = new OnRequestParentOutputAttributesArgs(UniqueId, "Input");
					OnRequestParentOutputAttributes.Invoke(this, requestArgs);
					parentOutputs = requestArgs.ParentOutputs.ToList();
				}
				return parentOutputs;
			}
		}
		/// <summary>
		/// Raises OnVariableRequest so the host can fill in the value, then decrypts it when
		/// isEncrypted is true.
		/// </summary>
		public string GetVariableValue(string variableName, bool isEncrypted = false)
		{
			var requestArgs = new OnVariableRequestArgs(variableName);
			OnVariableRequest?.Invoke(this, requestArgs);
			return isEncrypted ? decrypt(requestArgs.Value) : requestArgs.Value;
		}
		public void Create(Configuration configuration)
		{
			config = configuration;

			// The metadata file content is decoded with the default encoding and passed as JSON to
			// Rest, which supplies the schemas and the client.
			var contents = XMIoT.Framework.Settings.File.Parse(config["MetadataFile"]);
			var json = Encoding.Default.GetString(contents.Content);

			rest = new Rest(json, false);
			dsInSchema = rest.GetInputProperties(Operation);
			dsOutSchema = rest.GetOutputProperties(Operation);
			restClient = rest.GetRestClient(AuthType, Username, Password, BearerToken, CustomHeaderKey, CustomHeaderValue, ClientId, ClientSecret, Scope);
			if (AuthType == RalvaVik.RestApi.Enums.AuthTypes.OAuth)
			{
				// The timestamp still holds its default value at this point, so the comparison is
				// false for any interval from 1 to 24; a token is fetched anyway, because GetToken
				// also fetches when authToken is null.
				var shouldGenerateToken = LastClientRefreshTimeStamp.AddHours(RefreshClientTokenInterval) >= DateTime.UtcNow ? true : false;
				authToken = GetToken(shouldGenerateToken);
			}
			else if (AuthType == RalvaVik.RestApi.Enums.AuthTypes.BoonAmber)
			{
				// boonAuthToken is null on the first Create, so a token is always fetched here.
				var shouldGenerateToken = boonAuthToken == null || boonAuthToken.ExpiryDate <= DateTime.UtcNow ? true : false;
				boonAuthToken = GetBoonToken(shouldGenerateToken);
			}
		}

		public void Destroy()
		{
		}

		public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
		{
			return Rest.GetConfigurationTemplate(template, parameters, ParentOutputs);
		}

		public IEnumerable<XMIoT.Framework.Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
		{
			return new XMIoT.Framework.Attribute[] { };
		}

		/// <summary>
		/// Used at design time: it lists the parent's attributes first, then each column of the
		/// ResultEntity table in the operation's output schema. A column is skipped when an
		/// attribute with the same name is already listed, so parent names take precedence. If the
		/// metadata file has no content, only the parent attributes are returned.
		/// </summary>
		public IEnumerable<XMIoT.Framework.Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
		{
			config = new Configuration { Parameters = parameters };
			var resultAttributes = new List<XMIoT.Framework.Attribute>();
			resultAttributes.AddRange(ParentOutputs);
			var contents = XMIoT.Framework.Settings.File.Parse(config["MetadataFile"]);
			var operation = config["Operation"];
			var resultEntity = config["ResultEntity"];
			if (contents.Content != null)
			{
				var json = Encoding.Default.GetString(contents.Content);
				rest = new Rest(json, false);
				dsOutSchema = rest.GetOutputProperties(operation);
				foreach (DataTable dt in dsOutSchema.Tables)
				{
					if (dt.TableName == resultEntity)
					{
						foreach (DataColumn dc in dt.Columns)
						{
							string key = dc.ColumnName;
							var attribute = new XMIoT.Framework.Attribute(key, dc.DataType.GetIoTType());
							if (!resultAttributes.Any(o => o.Name == key))
							{
								resultAttributes.Add(attribute);
							}
						}
					}
				}
			}
			return resultAttributes;
		}

		/// <summary>
		/// The request is made once for each event, one at a time, and all results are published
		/// together in a single OnPublish call at the end.
		/// </summary>
		public void Receive(string endpointName, JArray events)
		{
			JArray outputs = new JArray();
			foreach (JObject item in events)
			{
				// Clone copies the tables and columns but not the rows, so each event starts from
				// an empty copy of the input schema.
				DataSet inputDs = dsInSchema.Clone();
				//loop through all the tables
				foreach (DataTable table in inputDs.Tables)
				{
					table.Rows.Clear();
					var row = table.NewRow();
					//for each table, loop through all the columns
					foreach (DataColumn column in table.Columns)
					{
						//is there a mapping defined?
						var columnName = column.ColumnName;
						// A true flag means parameter names a field of the event to read. A false
						// flag means parameter is a constant, parsed below into the column's type.
						var (hasParameter, parameter) = Helpers.GetColumnValueOrMap(config, table.Columns, columnName, inputDs.Tables.Count);
						if (hasParameter)
						{
							// An empty mapping stores an empty string, and a field missing from
							// the event gives null from the indexer.
							var value = string.IsNullOrWhiteSpace(parameter) ? "" : item[parameter];
							//handle dates
							if (column.DataType == typeof(string) && value != null && ((JValue)value).Type == JTokenType.Date)
							{
								row[columnName] = ((JValue)value).ToString("o");
							}
							else
							{
								row[columnName] = value;
							}
						}
						else
						{
							//transform types
							if (column.DataType == typeof(DateTime))
							{
								row[columnName] = DateTime.Parse(parameter);
							}
							else if (column.DataType == typeof(System.Int64))
							{
								row[columnName] = long.Parse(parameter);
							}
							else if (column.DataType == typeof(System.Int32))
							{
								row[columnName] = int.Parse(parameter);
							}
							else if (column.DataType == typeof(System.Double))
							{
								row[columnName] = double.Parse(parameter);
							}
							else if (column.DataType == typeof(System.Single))
							{
								row[columnName] = float.Parse(parameter);
							}
							else if (column.DataType == typeof(System.Boolean))
							{
								row[columnName] = bool.Parse(parameter);
							}
							else if (column.DataType == typeof(System.String))
							{
								row[columnName] = parameter;
							}
						}
					}
					table.Rows.Add(row);
				}

				var result = MakeRequest(inputDs);
				// With no ResultEntity, the response is discarded and the original events are
				// published unchanged.
				if (!string.IsNullOrEmpty(ResultEntity))
				{
					foreach (DataTable dt in result.Tables)
					{
						if (dt.TableName == ResultEntity)
						{
							foreach (DataRow row in dt.Rows)
							{
								// Each result row gives its own copy of the event. An event whose
								// request returns no rows in that table adds nothing to outputs.
								JObject newJObject = (JObject)item.DeepClone();
								foreach (var dc in dt.Columns)
								{
									var colName = ((DataColumn)dc).ColumnName;
									// SelectToken reads the column name as a JSON path, so a
									// column is skipped when the event already has a value at that
									// path; event fields are never overwritten by the response.
									if (newJObject.SelectToken(colName) == null)
										newJObject.Add(new JProperty(colName, row[colName]));
								}
								outputs.Add(newJObject);
							}
						}
					}
				}
			}
			OnPublish?.Invoke(this, new OnPublishArgs(string.IsNullOrEmpty(ResultEntity) ? events : outputs, "Output"));
		}

		private DataSet MakeRequest(DataSet dsIn)
		{
			// OAuth headers are only set when Accept is configured; without it, the request uses
			// the headers the client was created with.
			if (!string.IsNullOrEmpty(Accept) && AuthType == RalvaVik.RestApi.Enums.AuthTypes.OAuth)
			{
				// A new token is fetched once the last fetch is more than the interval old; with a
				// 2-hour interval and a fetch at 10:00, a call at 12:30 compares 10:00 with 10:30
				// and refreshes.
				var shouldGenerateToken = LastClientRefreshTimeStamp < DateTime.UtcNow.AddHours(-RefreshClientTokenInterval) ? true : false;
				authToken = GetToken(shouldGenerateToken);
				var accessToken = authToken.Token;
				var headers = new Dictionary<string, string>
				{
					{ "Accept" , Accept },
					{ "Content-Type", "application/json" },
					{ "Authorization", "Bearer " + accessToken }
				};
				restClient.Headers = headers;
			}
			else if (AuthType == AuthTypes.BoonAmber)
			{
				// Relies on Create having stored a token. A new one is requested as soon as the
				// stored token's ExpiryDate has passed.
				var shouldGenerateToken = boonAuthToken.ExpiryDate <= DateTime.UtcNow ? true : false;
				boonAuthToken = GetBoonToken(shouldGenerateToken);
				var accessToken = boonAuthToken.Token;
				var headers = new Dictionary<string, string>
				{
					{ "Content-Type", "application/json" },
					{ "Authorization", "Bearer " + accessToken }
				};
				restClient.Headers = headers;
			}
			else if (AuthType == RalvaVik.RestApi.Enums.AuthTypes.CustomHeader && UseCustomHeaderRest)
			{
				// With no header value yet, one is fetched through the separate auth request, and
				// the call then proceeds to the final request below.
				if(restClient.CustomHeaderValue == null)
                {
					restClient.CustomHeaderValue = Helpers.MakeCustomHeaderAuthRequest(CustomHeaderRestUrl, CustomHeaderRestMethod, CustomHeaderRestBody, CustomHeaderRestJPath);
                }
                else
                {
                    // With a header value already stored, the operation is tried first. Only a
                    // failure whose inner exception is a WebException gets a new header value and
                    // one retry through the final request; any other exception propagates to the
                    // caller.
                    try
                    {
                        // When ResultJPath is set, it is passed to PerformOperation along with a
                        // null argument; otherwise the shorter overload is used. A fresh copy of
                        // the output schema is passed on each call.
                        return string.IsNullOrWhiteSpace(ResultJPath) ? rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl) : rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl, null, ResultJPath);
                    }
                    catch(Exception ex) when (ex.InnerException is System.Net.WebException)
                    {
						restClient.CustomHeaderValue = Helpers.MakeCustomHeaderAuthRequest(CustomHeaderRestUrl, CustomHeaderRestMethod, CustomHeaderRestBody, CustomHeaderRestJPath);
					}
                }
            }
			return string.IsNullOrWhiteSpace(ResultJPath) ? rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl) : rest.PerformOperation(restClient, Operation, dsIn, dsOutSchema.Clone(), BaseUrl, null, ResultJPath);
		}

		public void Start()
		{
		}

		/// <summary>
		/// Returns the messages for every problem found; an empty array means the parameters
		/// passed. The authentication checks apply only when UseAuth parses as true.
		/// </summary>
		public string[] Validate(IDictionary<string, string> parameters)
		{
			config = new Configuration { Parameters = parameters };
			var errors = new List<string>();
			if (string.IsNullOrWhiteSpace(BaseUrl))
			{
				errors.Add("Base Url is not specified");
			}
			if (string.IsNullOrWhiteSpace(MetadataFile))
			{
				errors.Add("Metadata File is not specified");
			}
			if (UseAuth)
			{
				//Basic requires Username + Password
				if (AuthType == AuthTypes.Basic || AuthType == AuthTypes.BoonAmber)
				{
					if (string.IsNullOrWhiteSpace(Username))
					{
						errors.Add("Username is not specified");
					}
					if (string.IsNullOrWhiteSpace(Password))
					{
						errors.Add("Password is not specified");
					}
				}
				//Bearer requires Token
				else if (AuthType == AuthTypes.Bearer)
				{
					if (string.IsNullOrWhiteSpace(BearerToken))
					{
						errors.Add("Bearer Token is not specified");
					}
				}
				//Custom Header requires Key + Value
				else if (AuthType == AuthTypes.CustomHeader)
				{
					if (string.IsNullOrWhiteSpace(CustomHeaderKey))
					{
						errors.Add("Custom Header Key is not specified");
					}
					// When the header value comes from a separate request, that request's URL,
					// body and JPath are required instead of a fixed header value.
					if (UseCustomHeaderRest)
					{
						if(string.IsNullOrWhiteSpace(CustomHeaderRestUrl))
							errors.Add("Custom Header Rest Url is not specified");
						if (string.IsNullOrWhiteSpace(CustomHeaderRestBody))
							errors.Add("Custom Header Rest Body is not specified");
						if (string.IsNullOrWhiteSpace(CustomHeaderRestJPath))
							errors.Add("Custom Header Rest JPath is not specified");
					}
					else if(string.IsNullOrWhiteSpace(CustomHeaderValue))
					{
						errors.Add("Custom Header Value is not specified");
					}
				}
				//o-auth requires auth token payload props
				if (AuthType == AuthTypes.OAuth)
				{
					if (string.IsNullOrWhiteSpace(AuthEndpoint))
					{
						errors.Add("Authentication endpoint is not specified");
					}
					if (string.IsNullOrWhiteSpace(ClientId))
					{
						errors.Add("Client Id is not specified");
					}
					if (string.IsNullOrWhiteSpace(ClientSecret))
					{
						errors.Add("ClientSecret is not specified");
					}
					if (string.IsNullOrWhiteSpace(Scope))
					{
						errors.Add("Scope is not specified");
					}
				}
			}

			if (string.IsNullOrWhiteSpace(Operation))
			{
				errors.Add("Operation is not specified");
			}
			// The setting is read as 1 when it is absent or not a number, so only an explicit
			// value outside 1 to 24 fails here.
			if (RefreshClientTokenInterval < 1 || RefreshClientTokenInterval > 24)
			{
				errors.Add("RefreshClientTokenInterval should be within 1 to 24 hours");
			}

			return errors.ToArray();
		}

		/// <summary>
		/// Returns the cached token unless a refresh is asked for or none is cached yet. The
		/// timestamp moves only after a successful fetch, so a failed fetch is tried again on the
		/// next call.
		/// </summary>
		public OAuthToken GetToken(bool refreshToken)
		{
			if (refreshToken || authToken == null)
			{
				try
				{
					var newAuthToken = rest.GetOAuthToken(AuthEndpoint, ClientId, ClientSecret, Scope);
					LastClientRefreshTimeStamp = DateTime.UtcNow;
					return newAuthToken;
				}
				catch (Exception ex)
				{
					// Only the original message is kept in the text of the new exception.
					throw new Exception("Failed to generate new token. " + ex.Message);
				}
			}
			else
			{
				return authToken;
			}
		}

		/// <summary>
		/// Unlike GetToken, it records no timestamp, because callers decide when to refresh from
		/// the token's own ExpiryDate.
		/// </summary>
		public BoonOAuthToken GetBoonToken(bool refreshToken)
		{

			if (refreshToken || boonAuthToken == null)
			{
				try
				{
					return rest.GetBoonOAuthToken(BaseUrl, Username, Password);
				}
				catch (Exception ex)
				{
					throw new Exception("Failed to generate new token. " + ex.Message);
				}
			}
			else
			{
				return boonAuthToken;
			}
		}
	}
}
