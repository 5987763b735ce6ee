/*
 * Runs an embedded Python script once per incoming event and publishes each event again with the
 * script's text result added as a GeneratedText field. GetConfigurationTemplate shapes the
 * settings form. Validate checks a parameter set. Create stores the configuration, prepares the
 * Python engine and loads the script, so Receive must come after Create: it relies on config and
 * pythonScript from that call. For each event, Receive builds a JSON structure from the grid's
 * mappings and writes it, the host URL and the model into the script's input(...) lines through
 * MapInputs. It then either runs the script in-process under the Python GIL or writes it to a file
 * and runs a separate python.exe, depending on the Accelerator setting. Shared state is the
 * config, the loaded script and the cached input grid and parent outputs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using XMIoT.Framework;
using XMIoT.Framework.Settings.Enums;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Python.Runtime;
using ManagedCuda;
using XMIoT.Framework.Settings;
using System.Reflection;
using System.IO;
using System.Diagnostics;
using System.Resources;
using System.Text.RegularExpressions;
using Attribute = XMIoT.Framework.Attribute;


namespace RalvaVik.Ollama
{
    public class ActionAgentPython : IAgent, IReceivingAgent, IPublishesError, IUsesVariable
    {
        /// <summary>
        /// Receive ignores its endpoint argument. GetOutputAttributes only returns attributes for
        /// the Output endpoint.
        /// </summary>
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
        private const string ATTR_OLLAMA_HOST_URL = "OllamaHostUrl";
        private const string ATTR_OLLAMA_MODEL = "OllamaModel";
        private const string ATTR_OLLAMA_HOST_URL_VAR = "vOllamaHostUrl";
        private const string ATTR_OLLAMA_MODEL_VAR = "vOllamaModel";
        private const string ATTR_JSON_FILE = "JsonStructureFile";
        private const string ATTR_JSON_STRUCTURE = "JsonStructure";
        private const string ATTR_INPUT_GRID = "InputGrid";

        /// <summary>
        /// The key of the embedded script in the assembly resources. It is also the base of the
        /// file names written in GPU mode.
        /// </summary>
        private const string PYTHON_RESOURCE_NAME = "local_generic";
        /// <summary>
        /// The Python global that the CPU path reads after running the script.
        /// </summary>
        private const string ATTR_OUTPUT = "generated_text";
        /// <summary>
        /// The field added to each published event, and the output attribute declared for it.
        /// </summary>
        private const string ATTR_OUTPUT_COL = "GeneratedText";

        /// <summary>
        /// Holds the unmodified script text loaded in Create. Receive maps a fresh copy from it for
        /// every event.
        /// </summary>
        private string pythonScript;
        private Configuration config;
        /// <summary>
        /// Holds the input grid once it has been built from the configuration.
        /// </summary>
        private Grid _InputGrid;
        /// <summary>
        /// Holds the parent outputs once they have been fetched through the request event.
        /// </summary>
        private List<Attribute> parentOutputs;

        public event EventHandler<OnPublishArgs> OnPublish;
        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
        public event EventHandler<OnErrorArgs> OnPublishError;
        public event EventHandler<OnVariableRequestArgs> OnVariableRequest;

        public bool UseEnvironmentVariables
        {
            get
            {
                // A missing or unparsable value leaves the out variable false, so only a value
                // bool.TryParse accepts as true turns this on.
                bool.TryParse(config[ATTR_USE_ENVIRONMENT_VARIABLES], out var isUseEnvironmentVariables);
                return isUseEnvironmentVariables;
            }
        }
        public bool UseConnVariables
        {
            get
            {
                bool.TryParse(config[ATTR_USE_CONN_VARIABLES], out var isUseConnVariables);
                return isUseConnVariables;
            }
        }
        /// <summary>
        /// When connection variables are on, the stored setting is a variable name that is resolved
        /// through OnVariableRequest on each read. Otherwise the stored text is used as is. In the
        /// template its options are parent output names, so Receive also tries the value as an
        /// event field name.
        /// </summary>
        public string OllamaHostUrl { get => UseConnVariables ? GetVariableValue(config[ATTR_OLLAMA_HOST_URL_VAR]) : config[ATTR_OLLAMA_HOST_URL]; }
        public string OllamaModel { get => UseConnVariables ? GetVariableValue(config[ATTR_OLLAMA_MODEL_VAR]) : config[ATTR_OLLAMA_MODEL]; }
        public string JsonFile { get => config[ATTR_JSON_FILE]; }
        private byte[] JsonFileContent { 
            // The setting string is parsed as an uploaded file. With no setting, or with no parsed
            // content, the result is null.
            get => JsonFile == null? null : XMIoT.Framework.Settings.File.Parse(JsonFile)?.Content?? null; 
        }
        public string JsonStructure
        {
            // Decodes the uploaded file as UTF-8. With no file the result is an empty string,
            // which Validate reports as a missing structure.
            get => JsonFileContent != null ? Encoding.UTF8.GetString(JsonFileContent, 0, JsonFileContent.Length) : "";
        }
        public Grid InputGrid
        {
            get
            {
                // The grid is built once from the config current at first read and kept from then
                // on.
                if (_InputGrid == null)
                {
                    _InputGrid = new Grid() { Value = config[ATTR_INPUT_GRID] };
                }
                return _InputGrid;
            }
        }

        public long UniqueId { get; set; }

        public List<Attribute> ParentOutputs
        {
            get
            {
                if (parentOutputs == null)
                {
                    var args = new OnRequestParentOutputAttributesArgs(UniqueId, InputEndpoint);
                    // This is invoked without a null check, so a handler must be attached before
                    // the first read. The result is cached, so later reads do not raise the event
                    // again.
                    OnRequestParentOutputAttributes.Invoke(this, args);
                    parentOutputs = args.ParentOutputs.ToList();
                }

                return parentOutputs;
            }
        }
        /// <summary>
        /// The host supplies the variable's value through the event arguments. With isEncrypted
        /// set, that value is also passed through the decrypt request.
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
            // The decrypted value comes back in the same argument object that the handler fills.
            OnDecryptRequest?.Invoke(this, args);
            return args.DecryptedValue;
        }

        /// <summary>
        /// Only the exact value "GpuAccelerated" selects the external-process path. Any other
        /// value, null included, runs the script in-process.
        /// </summary>
        private string Accelerator { get => config["Accelerator"]; }

        /// <summary>
        /// Fills the template with the current parameters, then adjusts options, visibility and
        /// required flags from those values and from GPU detection. The result is returned as
        /// serialized settings.
        /// </summary>
        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            var settings = XMIoT.Framework.Settings.Settings.Parse(template);
            new Populator(parameters, true).Populate(settings);

            bool hasCudaGpu = this.hasCudaGpu();
            var accelerator_mode = (DropDown)settings.Find("Accelerator");
            var errorTextBox = (Title)settings.Find("ErrorMessage");
            var gpuChoice = new Option { DisplayMemeber = "GPU Accelerated", ValueMemeber = "GpuAccelerated" };
            // The GPU option is offered only when a CUDA context can be created on this machine.
            if (hasCudaGpu && !accelerator_mode.Options.Contains(gpuChoice))
                accelerator_mode.Options.Add(gpuChoice);
            // When the saved choice is GPU mode but no GPU was found, the option is still added so
            // the saved value can be shown, and the error caption is made visible.
            if (!hasCudaGpu && accelerator_mode.Value == "GpuAccelerated")
            {
                errorTextBox.Caption = noGpuError;
                accelerator_mode.Options.Add(gpuChoice);
                errorTextBox.Visible = true;
            }
            else
                errorTextBox.Visible = false;
             
             
            var useEnvironmentVarCB = settings.Find(ATTR_USE_ENVIRONMENT_VARIABLES) as CheckBox;
            var useConnVarCB = settings.Find(ATTR_USE_CONN_VARIABLES) as CheckBox;
            var pythonPath = settings.Find(ATTR_PYTHON_PATH) as TextBox ;
            var pythonHome = settings.Find(ATTR_PYTHON_HOME) as TextBox ;
            var pythonDll = settings.Find(ATTR_PYTHON_DLL) as TextBox ;
            var pythonPathVar = settings.Find(ATTR_PYTHON_PATH_VAR) as VariableBox ;
            var pythonHomeVar = settings.Find(ATTR_PYTHON_HOME_VAR) as VariableBox ;
            var pythonDllVar = settings.Find(ATTR_PYTHON_DLL_VAR) as VariableBox ;
            var ollamaHostUrl = settings.Find(ATTR_OLLAMA_HOST_URL) as DropDown;
            var ollamaModel = settings.Find(ATTR_OLLAMA_MODEL) as DropDown;
            var ollamaHostUrlVar = settings.Find(ATTR_OLLAMA_HOST_URL_VAR) as VariableBox ;
            var ollamaModelVar = settings.Find(ATTR_OLLAMA_MODEL_VAR) as VariableBox ;
            // The variable pickers and the direct drop-downs for host URL and model are shown in
            // place of each other, depending on the checkbox.
            ollamaHostUrlVar.Visible = ollamaModelVar.Visible = useConnVarCB.Value;
            ollamaHostUrl.Visible = ollamaModel.Visible = !useConnVarCB.Value;
            var jsonFile = settings.Find(ATTR_JSON_FILE) as FileUpload;
            var jsonContent = jsonFile.Value?.Content ?? null;
            string jsonContentString = string.Empty;

            if (jsonContent != null)
            {
                jsonContentString = Encoding.UTF8.GetString(jsonContent, 0, jsonContent.Length);
            }

            var grid = settings.Find(ATTR_INPUT_GRID) as Grid;
            // Rows come only from the JSON structure, so manual insert and delete are turned off.
            grid.DisableInsert = grid.DisableDelete = true;
            var mapping = grid.Columns.First(s => s.Key == "Mapping") as DropDown;
            // The host URL, model and grid mapping drop-downs all list the parent output field
            // names. This reads ParentOutputs, so a handler must be attached.
            ollamaHostUrl.Options  = ollamaModel.Options = mapping.Options = ParentOutputs.Select(l => new Option { DisplayMemeber = l.Name, ValueMemeber = l.Name }).ToList();

            //Populate Grid
            if (!string.IsNullOrWhiteSpace(jsonContentString))
            {
                var jObj = new JObject();

                try 
                {
                    // On a parse failure jObj stays an empty object, so PopulateGrid returns an
                    // empty array and the grid value becomes "[]".
                    jObj = JObject.Parse(jsonContentString);
                    jsonFile.HelpText = "";
                }
                catch (Exception e)
                {
                    jsonFile.HelpText = "Json Structure is not in a valid JSON object format";
                }
                // The existing rows are passed in so that PopulateGrid can keep their mappings.
                var rows = grid.Rows?.ToList() ?? new List<IDictionary<string, object>>();
                JArray dgvArray = PopulateGrid(jObj, rows);

                grid.Value = dgvArray.ToString();
            }

            // GPU mode needs only the Python home, so the path and DLL fields are required only
            // outside it. With environment variables, none of the six fields is shown.
            if(!useEnvironmentVarCB.Value)
            {
                
                if (useConnVarCB.Value)
                {
                    pythonHomeVar.Visible = pythonHomeVar.Required = true;
                    pythonPathVar.Visible = pythonPathVar.Required = accelerator_mode.Value != "GpuAccelerated";
                    pythonDllVar.Visible = pythonDllVar.Required = accelerator_mode.Value != "GpuAccelerated";
                    pythonHome.Visible = pythonHome.Required=false;
                    pythonPath.Visible = pythonPath.Required =false;
                    pythonDll.Visible = pythonDll.Required =false;
                } 
                else
                {
                    pythonHome.Visible = pythonHome.Required=true;
                    pythonPath.Visible = pythonPath.Required=accelerator_mode.Value != "GpuAccelerated";
                    pythonDll.Visible = pythonDll.Required=accelerator_mode.Value != "GpuAccelerated";
                    pythonHomeVar.Visible = pythonHomeVar.Required=false;
                    pythonPathVar.Visible = pythonPathVar.Required=false;
                    pythonDllVar.Visible = pythonDllVar.Required=false;
                }
            }
            else
            {
                pythonHome.Visible = pythonHome.Required=false;
                pythonPath.Visible = pythonPath.Required=false;
                pythonDll.Visible = pythonDll.Required=false;
                pythonHomeVar.Visible = pythonHomeVar.Required=false;
                pythonPathVar.Visible = pythonPathVar.Required=false;
                pythonDllVar.Visible = pythonDllVar.Required=false;
            }

            return settings.ToString();
        }
        /// <summary>
        /// Builds one grid row per top-level property, and one per distinct role inside a
        /// "messages" array. For example,
        /// {"model":1,"messages":[{"role":"system"},{"role":"user"},{"role":"user"}]} gives the
        /// rows model, messages.system.content and messages.user.content. Duplicates are skipped by
        /// name.
        /// </summary>
        internal static JArray PopulateGrid(JObject jObj, List<IDictionary<string, object>> rows )
        {
            JArray dgvArray = new JArray();
            foreach (var prop in jObj.Properties())
            {
                if(prop.Name == "messages" && prop.Value.Type == JTokenType.Array)
                {
                    foreach(JObject child in prop.Value.Children())
                    {
                        var role = child["role"].ToString();
                        var rowName = $"messages.{role}.content";
                        if (!dgvArray.Any(r => r["Name"].ToString() == rowName))
                        {
                            dgvArray.Add(FindAndAddNewRow(rowName, rows));
                        }
                    }
                } else
                {
                    if (!dgvArray.Any(r => r["Name"].ToString() == prop.Name))
                    {
                        dgvArray.Add(FindAndAddNewRow(prop.Name, rows));
                    }
                }
                
            }

            return dgvArray;
        }
        /// <summary>
        /// Returns the existing row with the same name, Mapping included, so a saved mapping
        /// survives a rebuild. Otherwise the new row holds only the name.
        /// </summary>
        internal static JObject FindAndAddNewRow(string propName, List<IDictionary<string, object>> rows)
        {
            var row = rows.FirstOrDefault(r => r["Name"].ToString() == propName);

            if (row != null)
                return JObject.FromObject(row);
            else
            {
                JObject newObj = new JObject();
                newObj.Add("Name", propName);
                return newObj;
            }
        }

        public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            // The agent accepts whatever fields its parent sends.
            return ParentOutputs;
        }

        public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            if (endpoint == OutputEndpoint)
            {
                // Output is each input field passed through, plus the generated text column.
                var result = ParentOutputs.ToList();
                result.Add(new Attribute(ATTR_OUTPUT_COL, Types.String));
                return result;
            }
            else
                return Array.Empty<XMIoT.Framework.Attribute>();
        }

        /// <summary>
        /// Stores the parameters as config, so the computed properties below read them. Python
        /// settings are checked only when environment variables are not used. Python path and DLL
        /// are asked for only outside GPU mode, as the template hides them there.
        /// </summary>
        public string[] Validate(IDictionary<string, string> parameters)
        {
            // Later property reads, such as OllamaHostUrl and Accelerator, go through this config.
            config = new Configuration { Parameters = parameters };
            var errors = new List<string>();

            if(!UseEnvironmentVariables)
            {
                if(!UseConnVariables)
                {
                    if (string.IsNullOrWhiteSpace(config[ATTR_PYTHON_HOME]))
                        errors.Add("Python Home is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_PATH]))
                        errors.Add("Python Path is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_DLL]))
                        errors.Add("Python DLL Path is not specified");
                }
                else
                {
                    if (string.IsNullOrWhiteSpace(config[ATTR_PYTHON_HOME_VAR]))
                        errors.Add("Python Home is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_PATH_VAR]))
                        errors.Add("Python Path is not specified");
                    if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[ATTR_PYTHON_DLL_VAR]))
                        errors.Add("Python DLL Path is not specified");
                }
            }

            // With connection variables on, this check resolves the variable through the host, so
            // an unset variable also fails here.
            if (string.IsNullOrWhiteSpace(OllamaHostUrl))
                errors.Add("Ollama Host Url is not specified");

            if (string.IsNullOrWhiteSpace(OllamaModel))
                errors.Add("Ollama Model is not specified");

            if (string.IsNullOrWhiteSpace(JsonStructure))
                errors.Add("JSON Structure File is not specified");
            else
            {   
                //Validate JSON Strucure is valid
                try
                {
                    JObject structure = JObject.Parse(JsonStructure);
                }
                catch (Exception)
                {
                    errors.Add("JSON Structure is not in a valid JSON object format");
                }
                // Counts from 1 so the messages match the row order a user sees.
                var rowNumber = 0;
                // Reads the cached grid, which is built from config the first time it is read.
                foreach (var row in InputGrid.Rows)
                {
                    rowNumber++;
                    // A row counts as unmapped when it has no Mapping key or the value is null.
                    if (!row.ContainsKey("Mapping") || row["Mapping"] == null)
                    {
                        errors.Add($"Input Mapping not specified on row {rowNumber}");
                    }


                }
            }

            // The GPU check creates a CUDA context, the same test the template uses.
            if(!hasCudaGpu() && config["Accelerator"] == "GpuAccelerated")
                errors.Add(noGpuError);

            return errors.ToArray();
        }

        public void Create(Configuration configuration)
        {
            config = configuration;
            // A GPU-mode configuration is refused outright on a machine without CUDA.
            if(!hasCudaGpu() && Accelerator == "GpuAccelerated")
                throw new Exception(noGpuError);
            
            if(Accelerator != "GpuAccelerated") {
                // The Python engine is process-wide. The DLL, home and path can only be set before
                // it is first initialized, so an agent created after that reuses the existing
                // engine and its settings.
                if(!PythonEngine.IsInitialized)
                {
                    if(!UseEnvironmentVariables)
                    {
                        var homePath = string.Empty ;
                        var pathPath = string.Empty ;
                        var dllPath = string.Empty ;
                        if(UseConnVariables)
                        {
                            homePath = GetVariableValue(config[ATTR_PYTHON_HOME_VAR]) ;
                            pathPath = GetVariableValue(config[ATTR_PYTHON_PATH_VAR]) ;
                            dllPath = GetVariableValue(config[ATTR_PYTHON_DLL_VAR]) ;
                        }
                        else
                        {
                            homePath = config[ATTR_PYTHON_HOME];
                            pathPath = config[ATTR_PYTHON_PATH];
                            dllPath = config[ATTR_PYTHON_DLL];
                        }
                        
                        
                        // With environment variables on, none of these are set, and the runtime is
                        // left to find Python by itself.
                        Runtime.PythonDLL = dllPath;
                        PythonEngine.PythonHome = homePath;
                        PythonEngine.PythonPath = pathPath;   
                    }
                    
                }

                if(!PythonEngine.IsInitialized)
                {
                    PythonEngine.Initialize();
                    // Releases the GIL from this thread, so Receive calls on other threads can
                    // take it with Py.GIL().
                    PythonEngine.BeginAllowThreads();    
                }
                
            }

            //Read resource and fill in parameters from config
            pythonScript = Encoding.Default.GetString(Properties.Resources.ResourceManager.GetObject(PYTHON_RESOURCE_NAME) as byte[]);
            // For GPU mode the script is written next to the assembly, where each event's own
            // script file is written for a separate python.exe process to run.
            if(Accelerator == "GpuAccelerated"){
                //Cache Saved so that python can read the file
                filePath = cachePath+"\\"+"local_generic.py";
                try 
                {
                    // filePath is stored on the instance. Receive writes its own file per event
                    // instead of using this one.
                    System.IO.File.WriteAllText(filePath, pythonScript);   
                }
                catch (Exception e)
                {   
                    // The original exception is reduced to its message.
                    throw new Exception($"Error creating cache file: {e.Message}");
                }
                
            }
            
        }

        public void Start(){}

        public void Destroy(){}

        public void Receive(string endpointName, JArray events)
        {
            //Parameter initializations and defaults
            JArray outputArray = new JArray();
            
            var variableDict = new Dictionary<string, string>();
            // These three keys must match the names assigned from input(...) lines in the script,
            // as MapInputs looks each name up here.
            variableDict.Add("ollama_host_url", OllamaHostUrl);
            variableDict.Add("model", OllamaModel);
            variableDict.Add("structure_input", "");

            //Generate input params
            if (events.Count > 0)
            {
                // Each event gets its own structure and its own mapped script, and the results
                // collect into one published array.
                foreach (JObject eventObj in events)
                {
                    //Determine parameters from events
                    if (eventObj.Properties().Any(p => p.Name == OllamaHostUrl)) variableDict["ollama_host_url"] = eventObj[OllamaHostUrl].ToString();
                    if (eventObj.Properties().Any(p => p.Name == OllamaModel)) variableDict["model"] = eventObj[OllamaModel].ToString();

                    JObject structureJson = new JObject();

                    //Build messages Array
                    JArray messagesArray = new JArray();

                    //Iterate though grid mappings then map fields
                    foreach (var row in InputGrid.Rows)
                    {
                        // Rows come from PopulateGrid, so names are plain property names or
                        // messages.<role>.content.
                        var input = row["Name"].ToString();
                        var mapping = row["Mapping"].ToString();

                        if (input.StartsWith("messages"))
                        {
                            // For example, "messages.user.content" gives the role "user".
                            var role = input.Split('.')[1];
                            // A mapped field the event lacks reads as no content, so that message
                            // is dropped below, as other lacking fields go in as null.
                            var content = eventObj[mapping]?.ToString();

                            if (!string.IsNullOrEmpty(content))
                            {
                                JObject messageObj = new JObject
                                {
                                    {"role", role},
                                    {"content", content}
                                };
                                messagesArray.Add(messageObj);
                            }
                        } else
                        {
                            structureJson.Add(new JProperty(input, eventObj[mapping]));
                        }
                    }

                    // The messages array is always added after the mapped fields, even when it is
                    // empty.
                    structureJson.Add("messages", messagesArray);   

                    // The structure is passed on a single line, without formatting.
                    variableDict["structure_input"] = structureJson.ToString(Formatting.None);

                    //Format output Json and map input parameters to Python resource file
                    //Since .Format uses braces, must substitute variables with self defined function for usage
                    var mappedScript = MapInputs(pythonScript, variableDict);

                    // The output is a copy of the event, so the event itself is not changed when
                    // the result is added.
                    JObject outputJson = (JObject)eventObj.DeepClone();

                    if (Accelerator == "GpuAccelerated")
                    {
                        var homePath = string.Empty ;
                        if(!UseEnvironmentVariables) {
                            if(UseConnVariables)
                            {
                                homePath = GetVariableValue(config[ATTR_PYTHON_HOME_VAR]) ;
                            }
                            else
                            {
                                homePath = config[ATTR_PYTHON_HOME];
                            }
                        }
                        else
                            homePath = Environment.GetEnvironmentVariable("PYTHONHOME");
                        // The GPU path runs python.exe from the Python home folder. With
                        // environment variables the home is PYTHONHOME of the process, as on
                        // the CPU path.
                        string pythonExe = string.Format("{0}\\python.exe", homePath);
                        // Each event writes its script to a file of its own, so other instances
                        // and overlapping Receive calls cannot overwrite it.
                        var scriptPath = cachePath+"\\"+Guid.NewGuid().ToString("N")+"_"+"local_generic.py";
                        try
                        {
                            System.IO.File.WriteAllText(scriptPath, mappedScript); 
                        }
                        catch (Exception e)
                        {    
                            throw new Exception($"Error creating cache file: {e.Message}");
                        }
                      
                        try
                        {
                            Process process = new Process()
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
                            
                            process.Start();
                            // Everything the script writes to standard output becomes the field
                            // value, trailing newlines included.
                            var generatedResult = process.StandardOutput.ReadToEnd();
                            outputJson.Add(ATTR_OUTPUT_COL,JToken.FromObject(generatedResult));
                            outputArray.Add(outputJson);
                        }
                        catch (Exception e)
                        {
                            // A failure publishes an error and leaves this event out of the
                            // output. Later events still run.
                            OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "Receive", e.Message, e.InnerException?.Message ?? "", null));                  
                        }
                        finally
                        {
                            // The per-event script file is removed whether or not the run worked.
                            System.IO.File.Delete(scriptPath);
                        }
                    
                    }
                    else
                    {

                        //Handle Script Execution
                        using (Py.GIL())
                        {
                            using PyModule scope = Py.CreateScope();
                            try
                            {
                                // The script runs in a fresh scope per event, so globals from an
                                // earlier event do not carry over.
                                scope.Exec(mappedScript);
                                // If the script never sets generated_text, result stays null and
                                // the field is set to an empty string.
                                scope.TryGet(ATTR_OUTPUT, out PyObject result);
                                outputJson.Add(ATTR_OUTPUT_COL, JToken.FromObject(result?.ToString() ?? ""));
                                outputArray.Add(outputJson);
                            }
                            catch (Exception e)
                            {
                                OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "Receive", e.Message, e.InnerException?.Message ?? "", null));                    
                            }
                        }
                    }

                }
            }

            //Send output
            if (outputArray.Count > 0)
                OnPublish?.Invoke(this, new OnPublishArgs(outputArray, OutputEndpoint));
        }
        /// <summary>
        /// Matches an assignment whose right side contains an input(...) call, such as model =
        /// input("model").
        /// </summary>
        Regex inputLine = new Regex(@"=.*?input\((.*?)\)");
        Regex inputInner = new Regex(@"input\((.*?)\)");
        Regex importLine = new Regex(@"import\((.*?)\)");
        /// <summary>
        /// Copies the script line by line and replaces the input(...) call in each matching line
        /// with a quoted literal. The literal's value is looked up by the name left of the first
        /// '='. For example, with model mapped to m1, model = input("model") becomes model = 'm1'.
        /// A name missing from the dictionary throws KeyNotFoundException.
        /// </summary>
        public string MapInputs(string script, Dictionary<string, string> mappingDict)
        {
            string[] lines = script.Split('\n');
            string output = "";
            
            foreach (string line in lines)
            {
                if (inputLine.IsMatch(line))
                {
                    //Get key before the '=' sign of the variable
                    string key = line.Split('=')[0].Trim();


                    string mappedLine = inputInner.Replace(line, m => $"'{EscapeSingleQuote(mappingDict[key])}'");
                    output += mappedLine + "\n";
                }
                else
                {
                    // Each line gets '\n' back, so the result ends with one more newline than the
                    // input.
                    output += line + "\n";
                }
            }

            return output;
        }
        public string EscapeSingleQuote(string value)
        {
            // Backslashes are doubled first, so the backslashes added for quotes and line breaks
            // are not doubled again. For example, it's becomes it\'s.
            return value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
        }
        /// <summary>
        /// Treats any exception from creating a CUDA context as meaning no GPU is available. The
        /// context is disposed as soon as it has been made.
        /// </summary>
        private bool hasCudaGpu()
        {
            try
            {
                CudaContext context = new CudaContext();
                context.Dispose();
                return true;
            }
            catch(Exception ex)
            {
                return false;
            }
        }

        private const string noGpuError = "A GPU that supports CUDA was not detected. Please adjust your configuration to use CPU processing only, or switch to a streamhost machine that has a compatible GPU for CUDA support.";

        /// <summary>
        /// The folder of the running assembly, where GPU-mode script files are written.
        /// </summary>
        public string cachePath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        public string filePath = "";
    }
}
