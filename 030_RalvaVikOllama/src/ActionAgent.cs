/*
 * Sends each incoming record to an Ollama server's chat endpoint as a system and a user message,
 * then appends the reply, the elapsed seconds and a token count to that record. Host, model,
 * credentials and prompts come either from connection variables fetched through host events or
 * from configured input column names, whose values a record may supply. Validate or Create must
 * set the configuration before any property is read, and Create also builds the retry policy that
 * GenerateResponseAsync needs. Receive runs the requests record by record, reports each failure
 * through the error event and publishes the batch afterwards.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Polly;
using Polly.Retry;
using SharpToken;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using Attribute = XMIoT.Framework.Attribute;
using Types = XMIoT.Framework.Settings.Enums.Types;

namespace RalvaVik.Ollama
{
    public class ActionAgent : IAgent, IReceivingAgent, IPublishesError, IUsesVariable
    {
        private const string InputEndpoint = "Input";
        private const string OutputEndpoint = "Output";
        private const string ATTR_OLLAMA_HOST_URL_VAR = "vOllamaHostUrl";
        private const string ATTR_OLLAMA_MODEL_VAR = "vOllamaModel";
        private const string ATTR_OLLAMA_USERNAME_VAR = "vOllamaUsername";
        private const string ATTR_OLLAMA_PASSWORD_VAR = "vOllamaPassword";
        private const string ATTR_OLLAMA_HOST_URL = "OllamaHostUrl";
        private const string ATTR_OLLAMA_MODEL = "OllamaModel";
        private const string ATTR_OLLAMA_USERNAME = "OllamaUsername";
        private const string ATTR_OLLAMA_PASSWORD = "OllamaPassword";
        private const string ATTR_USE_CONN_VARIABLES = "UseConnVariables";
        /// <summary>
        /// Every configuration-backed property reads through this, so Validate or Create has to run
        /// before any of them is used.
        /// </summary>
        private Configuration config;
        /// <summary>
        /// Built in Create, so GenerateResponseAsync depends on Create having run.
        /// </summary>
        private AsyncRetryPolicy _retryPolicy;
        /// <summary>
        /// A default token, which can never signal cancellation, passed to every request.
        /// </summary>
        CancellationToken cancellationToken;
        /// <summary>
        /// Filled on first access to ParentOutputs and reused after that, so later changes upstream
        /// are not seen.
        /// </summary>
        private List<Attribute> parentOutputs;

        private const string ATTR_SYSTEM_PROMPT = "SystemPrompt";
        private const string ATTR_USER_PROMPT = "UserPrompt";
        private const string ATTR_TEMPERATURE = "Temperature";
        private const string ATTR_MAX_CONTENT_TOKENS = "MaxContentTokens";
        private const string ATTR_OUT_RESP_COL = "Response";
        private const string ATTR_OUT_RESP_TIME_COL = "ResponseTimeInSecs";
        private const string ATTR_OUT_TOKENS_COL = "Tokens";

        public event EventHandler<OnPublishArgs> OnPublish;
        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
        public event EventHandler<OnErrorArgs> OnPublishError;
        public event EventHandler<OnVariableRequestArgs> OnVariableRequest;

        public bool UseConnVariables
        {
            get
            {
                bool result;

                // A missing or non-boolean value leaves result false, which selects the literal
                // settings.
                bool.TryParse(config[ATTR_USE_CONN_VARIABLES], out result);
                return result;
            }
        }

        public string OllamaHostUrl
        {
            // With connection variables on, the setting holds a variable name whose value is
            // requested from the host on each read. Otherwise it holds a literal value, which
            // Receive also tries as an input column name.
            get => UseConnVariables ? GetVariableValue(config[ATTR_OLLAMA_HOST_URL_VAR]) : config[ATTR_OLLAMA_HOST_URL];
        }

        public string OllamaModel
        {
            get => UseConnVariables ? GetVariableValue(config[ATTR_OLLAMA_MODEL_VAR]) : config[ATTR_OLLAMA_MODEL];
        }

        public string OllamaUsername
        {
            get => UseConnVariables ? GetVariableValue(config[ATTR_OLLAMA_USERNAME_VAR]) : config[ATTR_OLLAMA_USERNAME];
        }

        public string OllamaPassword
        {
            // Only the password variable is sent through the decrypt request before use.
            get => UseConnVariables ? GetVariableValue(config[ATTR_OLLAMA_PASSWORD_VAR], true) : config[ATTR_OLLAMA_PASSWORD];
        }

        public string SystemPrompt => config[ATTR_SYSTEM_PROMPT];
        public string UserPrompt => config[ATTR_USER_PROMPT];
        public string Temperature => config[ATTR_TEMPERATURE];
        public int MaxContentTokens
        {
            get
            {
                // Missing or non-numeric text gives 0.
                return int.TryParse(config[ATTR_MAX_CONTENT_TOKENS], out int result) ? result : 0;
            }
        }

        public long UniqueId { get; set; }

        public List<Attribute> ParentOutputs
        {
            get
            {
                if (parentOutputs == null)
                {
                    // The host answers by filling ParentOutputs on the args, which are the columns
                    // arriving at the Input endpoint.
                    var args = new OnRequestParentOutputAttributesArgs(UniqueId, InputEndpoint);
                    OnRequestParentOutputAttributes.Invoke(this, args);

                    parentOutputs = args.ParentOutputs.ToList();
                }

                return parentOutputs;
            }
        }

        public string GetVariableValue(string variableName, bool isEncrypted = false)
        {
            var args = new OnVariableRequestArgs(variableName);
            OnVariableRequest?.Invoke(this, args);
            // The variable request fills args.Value; with isEncrypted that value is then passed
            // through the decrypt event.
            return isEncrypted ? decrypt(args.Value) : args.Value;
        }

        private string decrypt(string value)
        {
            var args = new OnDecryptRequestArgs(value);
            OnDecryptRequest?.Invoke(this, args);
            return args.DecryptedValue;
        }

        /// <summary>
        /// Fills the settings form from the saved parameters, switches between variable boxes and
        /// column dropdowns based on the checkbox, and fills the dropdown choices from the upstream
        /// columns.
        /// </summary>
        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            Settings settings = Settings.Parse(template);
            new Populator(parameters, true).Populate(settings);

            bool useConnVar = (settings.Find(ATTR_USE_CONN_VARIABLES) as CheckBox).Value;

            DropDown OllamaHostUrlSetting = settings.Find(ATTR_OLLAMA_HOST_URL) as DropDown;
            DropDown OllamaModelSetting = settings.Find(ATTR_OLLAMA_MODEL) as DropDown;
            DropDown OllamaUsernameSetting = settings.Find(ATTR_OLLAMA_USERNAME) as DropDown;
            DropDown OllamaPasswordSetting = settings.Find(ATTR_OLLAMA_PASSWORD) as DropDown;
            VariableBox OllamaHostUrlVarSetting = settings.Find(ATTR_OLLAMA_HOST_URL_VAR) as VariableBox;
            VariableBox OllamaModelVarSetting = settings.Find(ATTR_OLLAMA_MODEL_VAR) as VariableBox;
            VariableBox OllamaUsernameVarSetting = settings.Find(ATTR_OLLAMA_USERNAME_VAR) as VariableBox;
            VariableBox OllamaPasswordVarSetting = settings.Find(ATTR_OLLAMA_PASSWORD_VAR) as VariableBox;

            // Exactly one of the two groups is shown: variable boxes when the checkbox is ticked,
            // column dropdowns when it is not.
            OllamaHostUrlVarSetting.Visible = OllamaModelVarSetting.Visible = OllamaUsernameVarSetting.Visible = OllamaPasswordVarSetting.Visible = useConnVar;
            OllamaHostUrlSetting.Visible = OllamaModelSetting.Visible = OllamaUsernameSetting.Visible = OllamaPasswordSetting.Visible = !useConnVar;

            DropDown sysDropDown = settings.Find(ATTR_SYSTEM_PROMPT) as DropDown;
            DropDown userDropDown = settings.Find(ATTR_USER_PROMPT) as DropDown;

            DropDown temp = settings.Find(ATTR_TEMPERATURE) as DropDown;

            // Connection and prompt dropdowns may only name upstream string columns.
            OllamaHostUrlSetting.Options = OllamaModelSetting.Options = OllamaUsernameSetting.Options = OllamaPasswordSetting.Options = sysDropDown.Options = userDropDown.Options = ParentOutputs
                        .Where(o => o.Type == Types.String)
                        .Select(l => new Option { DisplayMemeber = l.Name, ValueMemeber = l.Name }).ToList();

            // Temperature may only name an upstream Double or Decimal column.
            temp.Options = ParentOutputs
                .Where(o => o.Type == Types.Double || o.Type == Types.Decimal)
                .Select(l => new Option { DisplayMemeber = l.Name, ValueMemeber = l.Name }).ToList();

            return settings.ToString();
        }

        public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            return ParentOutputs;
        }

        public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            // Output is the input columns followed by the three result columns; any other endpoint
            // gets none.
            if (endpoint == OutputEndpoint)
            {
                var output = ParentOutputs.ToList();
                output.Add(new Attribute(ATTR_OUT_RESP_COL, Types.String));
                output.Add(new Attribute(ATTR_OUT_RESP_TIME_COL, Types.Double));
                output.Add(new Attribute(ATTR_OUT_TOKENS_COL, Types.Decimal));
                return output;
            }

            return Array.Empty<Attribute>();
        }

        public string[] Validate(IDictionary<string, string> parameters)
        {
            // Replacing config here means the properties below read these parameters, including
            // variable lookups through the host events.
            config = new Configuration
            {
                Parameters = parameters
            };

            var result = new List<string>();

            // Each check reads the property, so with connection variables on it tests the resolved
            // variable value, not the variable name.
            if (String.IsNullOrWhiteSpace(OllamaHostUrl))
                result.Add("Ollama Host Url is not specified");

            if (String.IsNullOrWhiteSpace(OllamaModel))
                result.Add("Ollama Model is not specified");

            if (String.IsNullOrWhiteSpace(OllamaUsername))
                result.Add("Ollama Username is not specified");

            if (String.IsNullOrWhiteSpace(OllamaPassword))
                result.Add("Ollama Password is not specified");

            if (String.IsNullOrWhiteSpace(SystemPrompt))
                result.Add("System Prompt is not specified");

            if (String.IsNullOrWhiteSpace(UserPrompt))
                result.Add("User Prompt is not specified");

            return result.ToArray();
        }

        public void Create(Configuration configuration)
        {
            // Set the configuration
            config = configuration;

            this.cancellationToken = new CancellationToken();
            // Retries only HttpRequestException and TimeoutException, up to three times, waiting
            // 2^attempt seconds: 2, 4 and 8 seconds, so a request that keeps failing waits 14
            // seconds in all across four tries.
            this._retryPolicy = Policy.Handle<HttpRequestException>()
                       .Or<TimeoutException>()
                       .WaitAndRetryAsync(
                            retryCount: 3,
                            sleepDurationProvider: retryAttempt =>
                                TimeSpan.FromSeconds(Math.Pow(2, retryAttempt))
                        );
        }

        public void Start()
        {
        }

        public void Destroy()
        {
        }

        public void Receive(string endpointName, JArray events)
        {
            var OllamaHostVal = OllamaHostUrl;
            var OllamaModelVal = OllamaModel;
            var OllamaUsernameVal = OllamaUsername;
            var OllamaPasswordVal = OllamaPassword;
            var SystemPromptVal = SystemPrompt;
            var UserPromptVal = UserPrompt;
            var temperature = Temperature;
            // Fallback temperature, used when no valid value in range is found.
            var temco = 0.8;

            if (events.Count > 0)
            {
                var answered = false;
                // These values live outside the loop, so a value that one record overrides carries
                // into later records that lack that column.
                foreach (JObject jObject in events)
                {
                    var messages = new List<Dictionary<string, string>>();
                    var options = new Dictionary<string, object>();

                    // With literal settings, a setting that matches a column name in the record is
                    // replaced by that record's value; otherwise the setting text itself is sent.
                    if (!UseConnVariables)
                    {
                        if (jObject.Properties().Any(p => p.Name == OllamaHostUrl))
                            OllamaHostVal = jObject[OllamaHostUrl].ToString();

                        if (jObject.Properties().Any(p => p.Name == OllamaModel))
                            OllamaModelVal = jObject[OllamaModel].ToString();

                        if (jObject.Properties().Any(p => p.Name == OllamaUsername))
                            OllamaUsernameVal = jObject[OllamaUsername].ToString();

                        if (jObject.Properties().Any(p => p.Name == OllamaPassword))
                            OllamaPasswordVal = jObject[OllamaPassword].ToString();
                    }

                    if (jObject.Properties().Any(p => p.Name == SystemPrompt))
                        SystemPromptVal = jObject[SystemPrompt].ToString();

                    if (jObject.Properties().Any(p => p.Name == UserPrompt))
                        UserPromptVal = jObject[UserPrompt].ToString();

                    // If the record has the named column, its value is parsed; otherwise the
                    // setting text itself is tried as a number. For example, a setting of "0.3"
                    // with no such column gives 0.3, and unparsable text gives 0.8.
                    if (jObject.Properties().Any(p => p.Name == temperature))
                    {
                        if (double.TryParse(jObject[temperature].ToString(), out var temp1))
                            temco = temp1;
                        else temco = 0.8;
                    }
                    else
                    {
                        if (double.TryParse(temperature, out var temp1))
                            temco = temp1;
                        else temco = 0.8;
                    }

                    // Only 0 to 1 is accepted: a parsed 1.5 or -0.2 falls back to 0.8.
                    if (temco < 0 || temco > 1) temco = 0.8;

                    messages.Add(new Dictionary<string, string> { { "role", "system" }, { "content", SystemPromptVal } });
                    messages.Add(new Dictionary<string, string> { { "role", "user" }, { "content", UserPromptVal } });
                    options.Add("temperature", temco);

                    // The call blocks until the reply arrives, including any retry waits, so
                    // records in a batch are handled one after another.
                    try
                    {
                        (string responseContent, double responseTimeInSecs, int responseTokenCount) = GenerateResponseAsync(OllamaHostVal, OllamaUsernameVal, OllamaPasswordVal, messages, options, OllamaModelVal, MaxContentTokens, cancellationToken);

                        // JObject.Add throws when the record already has a property of that name,
                        // and that exception lands in the catch below after the request was made.
                        jObject.Add(ATTR_OUT_RESP_COL, responseContent);
                        jObject.Add(ATTR_OUT_RESP_TIME_COL, responseTimeInSecs);
                        jObject.Add(ATTR_OUT_TOKENS_COL, responseTokenCount);

                        answered = true;
                    }
                    catch (Exception ex)
                    {
                        // A failed record is reported and the loop moves on; it stays in the batch
                        // without the result columns.
                        OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "RalvaVik.Ollama.ActionAgent.Receive", ex.Message, ex.InnerException?.Message ?? "", null));
                    }
                }

                // The batch goes out once, after each of its records has been sent to the server.
                if (answered)
                    OnPublish?.Invoke(this, new OnPublishArgs(events, OutputEndpoint));
            }
        }

        /// <summary>
        /// Runs the retried request, blocking on its result, then counts tokens and measures
        /// elapsed time. Any failure, including retries running out, is wrapped in a plain
        /// Exception.
        /// </summary>
        public (string, double, int) GenerateResponseAsync(
            string url,
            string username,
            string password,
            List<Dictionary<string, string>> messages,
            Dictionary<string, object> options,
            string modelName,
            int maxTokens,
            CancellationToken cancellationToken = default)
        {
            DateTime start = DateTime.Now;
            try
            {
                // The policy re-runs the whole request, building a new client each time, when it
                // throws a retryable type.
                var responseContent = _retryPolicy.ExecuteAsync(async () =>
                {
                    return await GenerateOllamaResponse(url, username, password, messages, options, modelName, maxTokens, cancellationToken).ConfigureAwait(false);
                }).ConfigureAwait(false).GetAwaiter().GetResult();

                int usage = CountTokens(messages, responseContent, modelName);

                // Wall-clock time from before the first attempt, so it includes retry waits and
                // token counting.
                var responseTimeInSecs = (DateTime.Now - start).TotalSeconds;

                return (responseContent, responseTimeInSecs, usage);
            }
            catch (Exception ex)
            {
                throw new Exception($"Error generating response: {ex.Message}", ex);
            }
        }

        /// <summary>
        /// Posts one non-streaming chat request and returns message.content from the JSON reply.
        /// Only HTTP failures keep the HttpRequestException type that the retry policy recognises.
        /// </summary>
        private async Task<string> GenerateOllamaResponse(
            string url,
            string username,
            string password,
            List<Dictionary<string, string>> messages,
            Dictionary<string, object> options,
            string modelName,
            int maxTokens,
            CancellationToken cancellationToken)
        {
            try
            {
                using (HttpClient client = GetClient(url, username, password))
                {
                    // stream = false makes the server return a single JSON object instead of a
                    // stream of chunks.
                    var requestBody = new
                    {
                        model = modelName,
                        messages = messages,
                        stream = false,
                        options = options
                    };

                    var content = new StringContent(
                        JsonConvert.SerializeObject(requestBody),
                        Encoding.UTF8,
                        "application/json");

                    // The relative path is resolved against the client's BaseAddress set in
                    // GetClient.
                    var response = await client.PostAsync("api/chat", content, cancellationToken);
                    // A non-success status throws HttpRequestException here, which the catch below
                    // rethrows with the same type so it is retried.
                    response.EnsureSuccessStatusCode();

                    var responseBody = await response.Content.ReadAsStringAsync();
                    // Newtonsoft turns nested objects in a Dictionary<string, object> into
                    // JObject, which the type test below relies on.
                    var responseObject = JsonConvert.DeserializeObject<Dictionary<string, object>>(responseBody);

                    if (responseObject != null && responseObject.TryGetValue("message", out var messageObj))
                    {
                        if (messageObj is JObject message && message.TryGetValue("content", out var contentToken))
                        {
                            return contentToken.ToString();
                        }
                    }
                    // Thrown when message or message.content is absent; the last catch wraps it,
                    // so it is not retried.
                    throw new Exception("Received null or invalid response from Ollama API");
                }
            }
            catch (HttpRequestException ex)
            {
                // Keeping the HttpRequestException type lets the retry policy handle it.
                throw new HttpRequestException($"Error communicating with Ollama API: {ex.Message}", ex);
            }
            catch (JsonException ex)
            {
                // Parse errors become a plain Exception, which the policy does not retry.
                throw new Exception($"Error parsing Ollama API response: {ex.Message}", ex);
            }
            catch (Exception ex)
            {
                // Every other failure is wrapped with the model name and fails at once without a
                // retry.
                throw new Exception($"Unexpected error generating Ollama response for model: {modelName}", ex);
            }
        }
        /// <summary>
        /// Shared across all agent instances and keyed by model name, so each encoding is resolved
        /// once per process.
        /// </summary>
        private static ConcurrentDictionary<string, GptEncoding> EncodingCache = new ConcurrentDictionary<string, GptEncoding>();

        /// <summary>
        /// Adds the token counts of each message's content and of the response under the model's
        /// encoding. Roles and message framing are not counted: a 10-token system prompt, a
        /// 20-token user prompt and a 30-token reply give 60.
        /// </summary>
        public static int CountTokens(List<Dictionary<string, string>> messages, string response, string modelName)
        {
            var encoding = EncodingCache.GetOrAdd(modelName, key =>
            {
                try
                {
                    return GptEncoding.GetEncodingForModel(key);
                }
                catch (Exception)
                {
                    // Model names the tokenizer library does not know, as Ollama model names may
                    // be, fall back to this encoding.
                    return GptEncoding.GetEncoding("cl100k_base"); // Default encoding if model not found
                }
            });

            int count = 0;
            foreach (var message in messages)
            {
                // Every message built in Receive has a content key, so this lookup finds it.
                count += encoding.Encode(message["content"]).Count;
            }
            // Add tokens for the response
            count += encoding.Encode(response).Count;

            return count;
        }

        /// <summary>
        /// Builds a fresh client per request, disposed by the caller's using block.
        /// </summary>
        private HttpClient GetClient(string url, string username, string password)
        {
            var client = new HttpClient();
            client.BaseAddress = new Uri(url);

            // Add authentication if both username and password are provided
            if (!string.IsNullOrEmpty(username) && !string.IsNullOrEmpty(password))
            {
                // Basic authentication sends "username:password" as ASCII bytes in Base64; if
                // either part is empty, no Authorization header is added.
                var byteArray = Encoding.ASCII.GetBytes($"{username}:{password}");
                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue(
                    "Basic", Convert.ToBase64String(byteArray));
            }

            return client;
        }
    }
}
