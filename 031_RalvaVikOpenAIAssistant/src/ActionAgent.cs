/*
 * Sends each incoming record to an assistant by filling a Python script held as a resource with
 * the API key, assistant id, thread id and one chosen field of the record, then running it. Each
 * record is published again as a copy with the script's reply added as AssistantMessage. Create
 * must run before Receive, since most properties read the stored configuration. Without GPU
 * acceleration the script runs in an embedded CPython through Python.NET, which is set up once per
 * process. With GPU acceleration, each record runs as a separate python.exe process on a temporary
 * script file. The threadId field carries the assistant thread from one record to the next.
 */
using Newtonsoft.Json.Linq;
using Python.Runtime;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using RalvaVik.OpenAIAssistant.Properties;
using Attribute = XMIoT.Framework.Attribute;
using File = System.IO.File;

namespace RalvaVik.OpenAIAssistant
{
    /// <summary>
    /// Besides running records, the agent builds its settings form (GetConfigurationTemplate),
    /// checks the settings (Validate) and reports its input and output columns, which are its
    /// parent's columns.
    /// </summary>
    public class ActionAgent : IAgent, IReceivingAgent, IPublishesError, IUsesVariable
    {
        private const string InputEndpoint = "Input";
        private const string OutputEndpoint = "Output";

        private const string ATTR_PYTHON_HOME = "PythonHome";
        private const string ATTR_PYTHON_PATH = "PythonPath";
        private const string ATTR_PYTHON_DLL = "PythonDLL";

        private const string ATTR_PYTHON_HOME_VAR = "PythonHomeVariable";
        private const string ATTR_PYTHON_PATH_VAR = "PythonPathVariable";
        private const string ATTR_PYTHON_DLL_VAR = "PythonDLLVariable";

        private const string ATTR_USE_ENVIRONMENT_VARIABLES = "UseEnvironmentVariables";
        private const string ATTR_USE_CONN_VARIABLES = "UseConnVariables";
        private const string ATTR_OPEN_API_KEY = "OpenApiKey";
        private const string ATTR_ASSISTANT_ID = "AssistantId";
        private const string ATTR_OPEN_API_KEY_VAR = "vOpenApiKey";
        private const string ATTR_ASSISTANT_ID_VAR = "vAssistantId";
        private const string ATTR_USER_INPUT = "UserInput";
        private const string ATTR_PERSIST_THREAD = "PersistThread";


        /// <summary>
        /// Used both as the resource key for the script text and as the suffix of every script file
        /// written to cachePath.
        /// </summary>
        private const string PYTHON_RESOURCE_NAME = "gpt_generic";

        /// <summary>
        /// ATTR_OUTPUT and ATTR_THREAD_ID name Python variables read from the script's scope after
        /// it runs. ATTR_OUTPUT_COL names the field added to each published record.
        /// </summary>
        private const string ATTR_OUTPUT = "assistant_message";
        private const string ATTR_OUTPUT_COL = "AssistantMessage";
        private const string ATTR_THREAD_ID = "thread_id";

        const string PayloadChangeOption = "PayloadChange";
        const string PayloadChangeNew = "New";
        const string PayloadChangeAppendToExisting = "AppendToExisting";
        const string noGpuError = "A GPU that supports CUDA was not detected. Please adjust your configuration to use CPU processing only, or switch to a streamhost machine that has a compatible GPU for CUDA support.";

        string pythonScript;
        /// <summary>
        /// Matches lines that assign the result of an input(...) call, such as user_input =
        /// input("Question"). MapInputs uses these lines to find the values to fill in.
        /// </summary>
        readonly Regex inputLine = new Regex("=.*?input\\((.*?)\\)");
        /// <summary>
        /// Matches just the input(...) call, so that MapInputs replaces the call and keeps the rest
        /// of the line.
        /// </summary>
        readonly Regex inputInner = new Regex("input\\((.*?)\\)");
        readonly Regex importLine = new Regex("import\\((.*?)\\)");
        /// <summary>
        /// The folder of the running assembly, where the script files are written.
        /// </summary>
        public string cachePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        public string filePath = "";

        /// <summary>
        /// The thread id last reported by the embedded script. It is null until a record has run on
        /// the embedded path, and only that path sets it.
        /// </summary>
        private string threadId = null;

        /// <summary>
        /// Each of these properties parses the configuration again on every read. A missing or
        /// unparsable flag counts as false, so "True" gives true and "yes" gives false.
        /// </summary>
        public bool UseEnvironmentVariables => bool.TryParse(config[ATTR_USE_ENVIRONMENT_VARIABLES], out var val) ? val : false;
        public bool UseConnVariables => bool.TryParse(config[ATTR_USE_CONN_VARIABLES], out var val) ? val : false;
        /// <summary>
        /// With connection variables, the configured value is a variable name, resolved through
        /// OnVariableRequest on every read.
        /// </summary>
        public string OpenApiKey => UseConnVariables ? GetVariableValue(config[ATTR_OPEN_API_KEY_VAR]) : config[ATTR_OPEN_API_KEY];
        public string AssistantId => UseConnVariables ? GetVariableValue(config[ATTR_ASSISTANT_ID_VAR]) : config[ATTR_ASSISTANT_ID];
        public bool PersistThread => bool.TryParse(config[ATTR_PERSIST_THREAD], out var val) && val;


        public event EventHandler<OnPublishArgs> OnPublish;
        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
        public event EventHandler<OnErrorArgs> OnPublishError;
        public event EventHandler<OnVariableRequestArgs> OnVariableRequest;


        Configuration config;
        List<Attribute> parentOutputs;

        public long UniqueId { get; set; }

        /// <summary>
        /// Asks the host for the columns on the Input endpoint on first read and keeps them for the
        /// life of the instance. Later changes upstream are not picked up.
        /// </summary>
        public List<Attribute> ParentOutputs
        {
            get
            {
                if (parentOutputs == null)
                {
                    var args = new OnRequestParentOutputAttributesArgs(UniqueId, InputEndpoint);
                    OnRequestParentOutputAttributes(this, args);
                    parentOutputs = args.ParentOutputs.ToList();
                }

                return parentOutputs;
            }
        }
        /// <summary>
        /// Returns whatever the OnVariableRequest handler stored in the args. When isEncrypted is
        /// set, that value goes through the OnDecryptRequest handler before it is returned.
        /// </summary>
        public string GetVariableValue(string variableName, bool isEncrypted = false)
        {
            var args = new OnVariableRequestArgs(variableName);
            OnVariableRequest?.Invoke(this, args);
            return isEncrypted ? decrypt(args.Value) : args.Value;
        }

        private string decrypt(string value)
        {
            var args = new OnDecryptRequestArgs(value);
            OnDecryptRequest?.Invoke(this, args);
            return args.DecryptedValue;
        }
        private string Accelerator => config["Accelerator"];

        /// <summary>
        /// Fills the stored form template with the current parameters, then adjusts options, error
        /// text and field visibility to match the machine and the chosen switches before
        /// serialising the form back.
        /// </summary>
        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            var obj = XMIoT.Framework.Settings.Settings.Parse(template);
            new Populator(parameters, true).Populate(obj);

            // Probes for CUDA by opening a context, so each form render and each validation pays
            // for that probe.
            bool hasGPU = hasCudaGpu();

            DropDown accelerator = (DropDown)obj.Find("Accelerator");
            Title errorMessage = (Title)obj.Find("ErrorMessage");
            var acceleratorOption = new Option()
            {
                DisplayMemeber = "GPU Accelerated",
                ValueMemeber = "GpuAccelerated"
            };

            if (hasGPU && !accelerator.Options.Contains(acceleratorOption))
                accelerator.Options.Add(acceleratorOption);

            // A saved GpuAccelerated value on a machine without CUDA keeps the option in the list,
            // so the dropdown can still show its value next to the visible error.
            if (!hasGPU && accelerator.Value == "GpuAccelerated")
            {
                errorMessage.Caption = noGpuError;
                accelerator.Options.Add(acceleratorOption); //has been manually edited, add gpu option anyway so error message shows
                errorMessage.Visible = true;
            }
            else
            {
                errorMessage.Visible = false;
            }

            var useEnvVars = obj.Find(ATTR_USE_ENVIRONMENT_VARIABLES) as CheckBox;
            var useConnVars = obj.Find(ATTR_USE_CONN_VARIABLES) as CheckBox;
            var pythonHome = obj.Find(ATTR_PYTHON_HOME) as TextBox;
            var pythonPath = obj.Find(ATTR_PYTHON_PATH) as TextBox;
            var pythonDLL = obj.Find(ATTR_PYTHON_DLL) as TextBox;
            var pythonHomeVar = obj.Find(ATTR_PYTHON_HOME_VAR) as VariableBox;
            var pythonPathVar = obj.Find(ATTR_PYTHON_PATH_VAR) as VariableBox;
            var pythonDLLVar = obj.Find(ATTR_PYTHON_DLL_VAR) as VariableBox;
            var openApi = obj.Find(ATTR_OPEN_API_KEY) as TextBox;
            var assistant = obj.Find(ATTR_ASSISTANT_ID) as TextBox;
            var openApiVar = obj.Find(ATTR_OPEN_API_KEY_VAR) as VariableBox;
            var assistantVar = obj.Find(ATTR_ASSISTANT_ID_VAR) as VariableBox;
            var userInput = obj.Find(ATTR_USER_INPUT) as DropDown;

            // The UserInput dropdown lists the parent's column names. The chosen name is the
            // record field that Receive sends as user_input.
            userInput.Options = ParentOutputs.Select(l => new Option() { DisplayMemeber = l.Name, ValueMemeber = l.Name }).ToList();


            // Environment variables hide every Python field. Otherwise either the text boxes or
            // the variable boxes are shown. Path and DLL are only shown and demanded when GPU
            // acceleration is off, because the GPU path needs Python Home alone to find
            // python.exe.
            if (!useEnvVars.Value)
            {
                if (!useConnVars.Value)
                {
                    pythonHome.Visible = true;
                    pythonHome.Required = true;
                    pythonPath.Visible = pythonPath.Required = accelerator.Value != "GpuAccelerated";
                    pythonDLL.Visible = pythonDLL.Required = accelerator.Value != "GpuAccelerated";
                    pythonHomeVar.Visible = pythonHomeVar.Required = false;
                    pythonPathVar.Visible = pythonPathVar.Required = false;
                    pythonDLLVar.Visible = pythonDLLVar.Required = false;
                }

                else
                {
                    pythonHomeVar.Visible = pythonHomeVar.Required = true;
                    pythonPathVar.Visible = pythonPathVar.Required = accelerator.Value != "GpuAccelerated";
                    pythonDLLVar.Visible = pythonDLLVar.Required = accelerator.Value != "GpuAccelerated";
                    pythonHome.Visible = pythonHome.Required = false;
                    pythonPath.Visible = pythonPath.Required = false;
                    pythonDLL.Visible = pythonDLL.Required = false;
                }

            }

            else
            {
                pythonHome.Visible = pythonHome.Required = false;
                pythonPath.Visible = pythonPath.Required = false;
                pythonDLL.Visible = pythonDLL.Required = false;
                pythonHomeVar.Visible = pythonHomeVar.Required = false;
                pythonPathVar.Visible = pythonPathVar.Required = false;
                pythonDLLVar.Visible = pythonDLLVar.Required = false;
            }
                
            // The key and assistant id follow only the connection-variable switch, whatever the
            // Python settings are.
            openApiVar.Visible = assistantVar.Visible = useConnVars.Value;
            openApi.Visible = assistant.Visible = !useConnVars.Value;

           

            return obj.ToString();
        }

        public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            return ParentOutputs;
        }

        /// <summary>
        /// Only the Output endpoint has columns. It reports the parent's columns plus the
        /// AssistantMessage string column that Receive adds.
        /// </summary>
        public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            if (endpoint == OutputEndpoint)
            {
                var o = ParentOutputs.ToList();

                // A copy, so the cached ParentOutputs list and the inputs keep no AssistantMessage
                // column from an earlier call.
                o.Add(new Attribute(ATTR_OUTPUT_COL, Types.String));

                return o;

            }

            else
                return Array.Empty<Attribute>();
        }

        /// <summary>
        /// Validate replaces config with the given parameters first, because
        /// UseEnvironmentVariables, OpenApiKey, AssistantId and Accelerator all read from it.
        /// Errors build up rather than stopping at the first one, so a form with no Python Home and
        /// no key returns two messages.
        /// </summary>
        public string[] Validate(IDictionary<string, string> parameters)
        {
            config = new Configuration() { Parameters = parameters };
            var errors = new List<string>();

            // With GPU acceleration chosen only Python Home is demanded, as the form hides Path
            // and DLL then.
            if (!UseEnvironmentVariables)
            {
                if (!UseConnVariables)
                {
                    if (string.IsNullOrWhiteSpace(config[ATTR_PYTHON_HOME])) errors.Add("Python Home is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_PATH])) errors.Add("Python Path is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_DLL])) errors.Add("Python DLL Path is not specified");

                }

                else
                {
                    if (string.IsNullOrWhiteSpace(config[ATTR_PYTHON_HOME_VAR])) errors.Add("Python Home is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_PATH_VAR])) errors.Add("Python Path is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_DLL_VAR])) errors.Add("Python DLL Path is not specified");
                }
                
            }

            // With connection variables this resolves the variable, so an unset variable fails
            // here just like an empty text box.
            if (string.IsNullOrWhiteSpace(OpenApiKey)) errors.Add("Open Api Key is not specified");
            if (string.IsNullOrWhiteSpace(AssistantId)) errors.Add("Assistant ID is not specified");
            if (!hasCudaGpu() && config["Accelerator"] == "GpuAccelerated") errors.Add(noGpuError);
            return errors.ToArray();
        }

        /// <summary>
        /// Create keeps the configuration, refuses GPU acceleration without CUDA, sets up the
        /// embedded engine when needed, and loads the script text.
        /// </summary>
        public void Create(Configuration configuration)
        {
            config = configuration;

            if (!hasCudaGpu() && Accelerator == "GpuAccelerated")
                throw new Exception(noGpuError);

            if (Accelerator != "GpuAccelerated")
            {
                // The Python.NET engine belongs to the whole process. Only the first agent to
                // create it sets the DLL, home and path, and later agents reuse that engine
                // whatever their own settings are. With environment variables chosen, nothing is
                // set here.
                if (!PythonEngine.IsInitialized)
                {
                    if (!UseEnvironmentVariables)
                    {
                        string pythonHome = string.Empty;
                        string pythonPath = string.Empty;
                        string pythonDLL = string.Empty;

                        if (UseConnVariables)
                        {
                            pythonHome = GetVariableValue(config[ATTR_PYTHON_HOME_VAR]);
                            pythonPath = GetVariableValue(config[ATTR_PYTHON_PATH_VAR]);
                            pythonDLL = GetVariableValue(config[ATTR_PYTHON_DLL_VAR]);

                        }

                        else
                        {
                            pythonHome = config[ATTR_PYTHON_HOME];
                            pythonPath = config[ATTR_PYTHON_PATH];
                            pythonDLL = config[ATTR_PYTHON_DLL];

                        }
                        Runtime.PythonDLL = pythonDLL;
                        PythonEngine.PythonHome = pythonHome;
                        PythonEngine.PythonPath = pythonPath;
                    }
                }
                // BeginAllowThreads releases the GIL that Initialize leaves held by this thread.
                // Receive can then take it with Py.GIL() on whatever thread delivers records.
                if (!PythonEngine.IsInitialized)
                {
                    PythonEngine.Initialize();
                    PythonEngine.BeginAllowThreads();
                }
            }
            
            // The resource holds the script as bytes, which are decoded with the machine's default
            // encoding.
            pythonScript = Encoding.Default.GetString(Resources.ResourceManager.GetObject(PYTHON_RESOURCE_NAME) as byte[]);

            // Writes the unfilled script once at a fixed path. Receive writes its own per-record
            // files and does not read this one.
            if (Accelerator == "GpuAccelerated")
            {
                filePath = $"{cachePath}\\{PYTHON_RESOURCE_NAME}.py";

                try
                {
                    File.WriteAllText(filePath, pythonScript);
                }
                catch (Exception ex)
                {
                    throw new Exception($"Error creating cache file: {ex.Message}");
                }
            }

        }

     

        public void Start()
        {

        }

        public void Destroy()
        {

           
        }

        /// <summary>
        /// Builds one argument set per batch and runs the script once per record. It collects the
        /// records that succeed and publishes them together at the end. A failing record is
        /// reported through OnPublishError and left out, and the others still run.
        /// </summary>
        public void Receive(string endpointName, JArray events)
        {
            JArray outEvents = new JArray();

            Dictionary<string, string> inputDict = new Dictionary<string, string>();

            inputDict.Add("open_api_key", OpenApiKey);
            inputDict.Add("assistant_id", AssistantId);

            // Without PersistThread every batch starts with a null thread id, which MapInputs
            // writes into the script as an empty string.
            inputDict.Add(ATTR_THREAD_ID, PersistThread ? threadId : null);

            if (events.Count > 0)
            {
                foreach (JObject evt in events)
                {
                    // One dictionary is reused for every record in the batch; user_input changes
                    // per record, an absent field giving an empty message, and thread_id follows
                    // threadId as records update it.
                    if (!inputDict.ContainsKey("user_input"))
                        inputDict.Add("user_input", evt[config[ATTR_USER_INPUT]]?.ToString());
                    else
                        inputDict["user_input"] = evt[config[ATTR_USER_INPUT]]?.ToString();

                    // The script is filled again for every record, because user_input and possibly
                    // thread_id have changed.
                    string script = MapInputs(pythonScript, inputDict);

                    // A deep copy, so the incoming event is left unchanged when the reply field is
                    // added.
                    JObject outEvent = (JObject)evt.DeepClone();

                    if (Accelerator == "GpuAccelerated")
                    {
                        string pythonHome = string.Empty;

                        if (!UseEnvironmentVariables)
                        {
                            if (UseConnVariables)
                            {
                                pythonHome = GetVariableValue(config[ATTR_PYTHON_HOME_VAR]);
                             

                            }

                            else
                            {
                                pythonHome = config[ATTR_PYTHON_HOME];
                              

                            }
                        }
                        else pythonHome = Environment.GetEnvironmentVariable("PYTHONHOME");

                        // On the GPU path the interpreter is found as python.exe under Python
                        // Home; with environment variables chosen, Python Home comes from the
                        // PYTHONHOME environment variable, as it does for the embedded engine.
                        string pythonExe = $"{pythonHome}\\python.exe";
                        // The N format gives 32 hex digits without dashes, making each file name
                        // unique.
                        string scriptPath = $"{cachePath}\\{Guid.NewGuid():N}_{PYTHON_RESOURCE_NAME}.py";

                        try
                        {
                            // Each record writes a cache file of its own, so no other record or
                            // instance overwrites its script before its process is done.
                            File.WriteAllText(scriptPath, script);
                        }
                        catch (Exception ex)
                        {
                            throw new Exception($"Error creating cache file: {ex.Message}");
                        }

                        try
                        {
                            // Only standard output is redirected, so everything the script prints
                            // becomes the reply, trailing newline included. Error output and the
                            // exit code are not read.
                            Process p = new Process
                            {
                                StartInfo = new ProcessStartInfo
                                {
                                    FileName = pythonExe,
                                    Arguments = "\"" + scriptPath + "\"",
                                    RedirectStandardOutput = true,
                                    UseShellExecute = false,
                                    CreateNoWindow = true
                                }
                            };

                            p.Start();
                            // ReadToEnd blocks until the process closes its output, so the records
                            // run one after another.
                            string response = p.StandardOutput.ReadToEnd();
                            outEvent.Add(ATTR_OUTPUT_COL, JToken.FromObject(response));
                            outEvents.Add(outEvent);
                        }
                        catch (Exception ex)
                        {
                            OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "Receive", ex.Message, ex.InnerException?.Message ?? "", null));
                        }
                        finally
                        {
                            // The mapped script holds the API key, so it is not left in the program folder.
                            File.Delete(scriptPath);
                        }
                    }

                    else
                    {
                        // Holding the GIL for the whole run keeps the embedded interpreter on one
                        // thread at a time.
                        using (Py.GIL())
                        {
                            // A fresh scope per record keeps variables from one record's run out
                            // of the next.
                            using (PyModule scope = Py.CreateScope())
                            {
                                try
                                {
                                    scope.Exec(script);
                                    // If the script never sets the variable, response stays null
                                    // and the record gets an empty AssistantMessage.
                                    scope.TryGet(ATTR_OUTPUT, out var response);
                                    scope.TryGet(ATTR_THREAD_ID, out var thread);



                                    outEvent.Add(ATTR_OUTPUT_COL, JToken.FromObject(response?.ToString() ?? ""));
                                    // With PersistThread, the new id goes into inputDict for the
                                    // next record in this batch, and threadId carries it into the
                                    // next batch.
                                    threadId = thread?.ToString() ?? "";
                                    if (PersistThread) inputDict[ATTR_THREAD_ID] = threadId;
                                    outEvents.Add(outEvent);
                                }
                                catch (Exception ex)
                                {
                                    OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "Receive", ex.Message, ex.InnerException?.Message ?? "", null));
                                }
                            }
                        }
                    }
                }
            }

            // Nothing is published when every record failed or the batch was empty.
            if (outEvents.Count > 0) OnPublish?.Invoke(this, new OnPublishArgs(outEvents, OutputEndpoint));

        }

        /// <summary>
        /// Rewrites the script line by line. A line like user_input = input("Q") takes the text
        /// before its first '=' as the key and replaces the call with that key's value as a quoted
        /// literal, giving user_input = 'hello'. A key missing from mappingDict makes the
        /// Dictionary indexer throw. Lines without an assignment before input(...) stay as they
        /// are.
        /// </summary>
        public string MapInputs(string script, Dictionary<string, string> mappingDict)
        {
            // Splitting on '\n' leaves any '\r' at the end of each line, and rejoining adds a '\n'
            // after every line, so the result ends with one more newline than the input.
            string[] lines = script.Split('\n');
            string outStr = "";

            foreach (var line in lines)
            {
                //in each line determine if variable exists in input map
                if (inputLine.IsMatch(line))
                {
                    string key = line.Split('=')[0].Trim();
                    string mappedLine = inputInner.Replace(line, m => "'" + EscapePythonString(mappingDict[key]) + "'");

                    outStr += mappedLine + "\n";
                }

                else
                {
                    outStr += line + "\n";
                }

            }

            return outStr;
        }

        /// <summary>
        /// Makes a value safe inside a single-quoted Python literal. For example, it's becomes
        /// it\'s, a line break becomes \n and a backslash is doubled. A null value becomes an empty
        /// string.
        /// </summary>
        private static string EscapePythonString(string value)
        {
            if (value == null) return "";
            return value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
        }

        /// <summary>
        /// Reports CUDA as present only if a context can be created and released. Any exception
        /// while doing so counts as no GPU.
        /// </summary>
        private bool hasCudaGpu()
        {
            try
            {
                ManagedCuda.CudaContext ctx = new ManagedCuda.CudaContext();
                ctx.Dispose();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
