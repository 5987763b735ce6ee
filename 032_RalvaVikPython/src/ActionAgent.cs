/*
 * Runs an uploaded Python script once per incoming event and publishes the variables it names as
 * outputs. GetConfigurationTemplate builds the settings form and fills the inputs grid from the
 * script's input() lines, Validate checks the parameters, and Create loads the script and the
 * three grids into fields. With the GpuAccelerated choice, Create rewrites inputs to sys.argv and
 * writes a cache file that Receive runs through python.exe, parsing name:value lines from its
 * output. Otherwise Create starts the embedded pythonnet engine and Receive runs the script in a
 * fresh scope under the GIL, carrying configured globals between events. Create must run before
 * Receive.
 */
#region [ Imports ]

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text.RegularExpressions;
using ManagedCuda;
using Newtonsoft.Json.Linq;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using Attribute = XMIoT.Framework.Attribute;

#endregion
namespace RalvaVik.Python
{
    public class ActionAgent : IAgent, IReceivingAgent, IPublishesError, IUsesVariable
    {
        #region [ Enums and Constants ]

        /// <summary>
        /// InputEndpoint is passed when asking the host for parent output attributes;
        /// OutputEndpoint is the only endpoint that gets output attributes and the one every batch
        /// is published on.
        /// </summary>
        private const string InputEndpoint = "Input";
        private const string OutputEndpoint = "Output";
        /// <summary>
        /// The three plain keys hold the paths typed into text boxes. The three Variable keys below
        /// hold names of server variables, which are resolved to paths through GetVariableValue
        /// when UseServerVariables is on.
        /// </summary>
        private const string ATTR_PYTHON_HOME = "PythonHome";
        private const string ATTR_PYTHON_PATH = "PythonPath";
        private const string ATTR_PYTHON_DLL = "PythonDLL";
        private const string ATTR_PYTHON_HOME_VAR = "PythonHomeVariable";
        private const string ATTR_PYTHON_PATH_VAR = "PythonPathVariable";
        private const string ATTR_PYTHON_DLL_VAR = "PythonDLLVariable";
        private const string ATTR_FILE = "File";
        /// <summary>
        /// Grid keys: the inputs grid maps each script input variable to a parent field, the
        /// globals grid lists variables kept across events, and the outputs grid names each
        /// published variable with its type.
        /// </summary>
        private const string ATTR_INPUTS_GRID = "InputsGrid";
        private const string ATTR_GLOBALS_GRID = "GlobalsGrid";
        private const string ATTR_USE_ENVIRONMENT_VARIABLES = "UseEnvironmentVariables";
        private const string ATTR_USE_SERVER_VARIABLES = "UseServerVariables";
        private const string ATTR_INPUT_NAME = "Name";
        private const string ATTR_INPUT_MAPPING = "Mapping";
        private const string ATTR_OUTPUTS_GRID = "OutputsGrid";
        private const string ATTR_OUTPUT_NAME = "Name";
        private const string ATTR_OUTPUT_TYPE = "Type";
        private const string ATTTR_ZIP = "Zip";
        /// <summary>
        /// PayloadChange decides the shape of each output event: with AppendToExisting the input
        /// event's fields are copied first and the parent outputs are listed as output attributes;
        /// any other value starts every output event empty.
        /// </summary>
        private const string PayloadChangeOption = "PayloadChange";
        private const string PayloadChangeNew = "New";
        private const string PayloadChangeAppendToExisting = "AppendToExisting";
        /// <summary>
        /// Shown as the form's error title, returned by Validate and thrown by Create whenever
        /// GpuAccelerated is chosen but hasCudaGpu finds no CUDA device.
        /// </summary>
        private const string noGpuError = "A GPU that supports CUDA was not detected. Please adjust your configuration to use CPU processing only, or switch to a streamhost machine that has a compatible GPU for CUDA support.";

        #endregion
        #region [ Properties, Instance Variables ]

        /// <summary>
        /// Script variables assigned from input(), in script order, as ParsePython found them
        /// during Create. On the CPU path Receive only checks whether the list is empty, to decide
        /// if MapInputs must run.
        /// </summary>
        private List<string> inputs;

        /// <summary>
        /// Names from the globals grid, in row order. Each name is saved and reloaded through the
        /// pickle snippets and reseeded into every scope.
        /// </summary>
        private List<string> globals;

        /// <summary>
        /// Set by Create and cleared after the first CPU-path event, so the pickled globals file is
        /// read at most once per Create.
        /// </summary>
        private bool firstRun;

        /// <summary>
        /// Output variable name to its Type column text; the type picks the ConvertValue branch on
        /// the CPU path and is ignored on the GPU path.
        /// </summary>
        private Dictionary<string, string> outputs;

        /// <summary>
        /// Script text with comment lines dropped. On the GPU path Create replaces it with the
        /// sys.argv version that is written to the cache file.
        /// </summary>
        private string script;

        /// <summary>
        /// Input variable name to the parent event field that feeds it. Both MapInputs and the GPU
        /// argument list read event values through this dictionary.
        /// </summary>
        private Dictionary<string, string> mappingDict;

        /// <summary>
        /// Global name to the last value read back from a scope, starting as null for every
        /// configured name; each event's scope is seeded from it before the script runs.
        /// </summary>
        private Dictionary<string, object> cachedGlobals;

        /// <summary>
        /// Matches an '=' that is followed later on the same line by input(...). For example, "x =
        /// int(input())" matches, while a bare "input()" with no '=' before it does not, so such a
        /// line is neither recorded nor rewritten.
        /// </summary>
        Regex inputLine = new Regex(@"=.*?input\((.*?)\)");

        /// <summary>
        /// Matches from input( up to the first ')'. In "x = float(input('n'))" it matches
        /// "input('n')", leaving float( and the final ')' in place, so replacing the match keeps
        /// any wrapping conversion.
        /// </summary>
        Regex inputInner = new Regex(@"input\((.*?)\)");

        /// <summary>
        /// Matches only lines holding the text import followed directly by parentheses; a plain
        /// statement such as "import sys" does not match.
        /// </summary>
        Regex importLine = new Regex(@"import\((.*?)\)");

        /// <summary>
        /// Directory of the running assembly; the GPU path writes its script cache files here.
        /// </summary>
        public string cachePath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

        /// <summary>
        /// Set by Create on the GPU path only; Receive passes it to python.exe as the script
        /// argument, so it becomes sys.argv[0].
        /// </summary>
        public string filePath = "";

        #region IPublishesError Implementation

        public event EventHandler<OnPublishArgs> OnPublish;
        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;

        public event EventHandler<OnErrorArgs> OnPublishError;

        #endregion

        #region IUsesVariable Implementation

        public event EventHandler<OnVariableRequestArgs> OnVariableRequest;

        #endregion

        /// <summary>
        /// A missing or unparsable value counts as false. Both properties read config, so they work
        /// only after Validate or Create has set it.
        /// </summary>
        public bool UseEnvironmentVariables => bool.TryParse(config[ATTR_USE_ENVIRONMENT_VARIABLES], out bool useEnvironmentVariables) ? useEnvironmentVariables : false;
        public bool UseServerVariables => bool.TryParse(config[ATTR_USE_SERVER_VARIABLES], out bool useServerVariables) ? useServerVariables : false;

        private Configuration config;
        public long UniqueId { get; set; }
        private List<Attribute> parentOutputs;
        public List<Attribute> ParentOutputs
        {
            get
            {
                // Asked of the host once and then cached for the agent's lifetime. The event is
                // invoked without a null check, so a handler must be attached before the first
                // read.
                if (parentOutputs == null)
                {
                    OnRequestParentOutputAttributesArgs args = new OnRequestParentOutputAttributesArgs(UniqueId, InputEndpoint);
                    OnRequestParentOutputAttributes.Invoke(this, args);
                    parentOutputs = args.ParentOutputs.ToList();
                }
                return parentOutputs;
            }
        }

        /// <summary>
        /// The OnVariableRequest handler fills args.Value; with isEncrypted the value is then
        /// passed through decrypt. Create and Receive call it with isEncrypted left false.
        /// </summary>
        public string GetVariableValue(string variableName, bool isEncrypted = false)
        {
            var args = new OnVariableRequestArgs(variableName);
            OnVariableRequest?.Invoke(this, args);
            return isEncrypted ? decrypt(args.Value) : args.Value;
        }

        /// <summary>
        /// Decryption is delegated to the host through OnDecryptRequest; the result is whatever the
        /// handler puts in DecryptedValue.
        /// </summary>
        private string decrypt(string value)
        {
            var args = new OnDecryptRequestArgs(value);
            OnDecryptRequest?.Invoke(this, args);
            return args.DecryptedValue;
        }

        /// <summary>
        /// The raw config value; "GpuAccelerated" selects the python.exe subprocess path and any
        /// other value selects the embedded pythonnet engine.
        /// </summary>
        private string Accelerator => config["Accelerator"];

        #endregion

        #region [ IAgent Interface Implementation ] 

        /// <summary>
        /// Fills the settings template from the saved parameters, then adjusts it: it offers or
        /// flags the GPU option, shows and requires the Python path fields that fit the chosen
        /// source and accelerator, lists parent outputs as mapping choices and rebuilds the inputs
        /// grid from an uploaded .py file. The adjusted settings are returned as text.
        /// </summary>
        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            var settings = Settings.Parse(template);

            new Populator(parameters, populateGridData: true).Populate(settings);

            // The CUDA probe runs on every form render, so the GPU option tracks the machine the
            // form is built on.
            var gpuSupported = hasCudaGpu();

            var acceleratorCombo = settings.Find("Accelerator") as DropDown;
            var message = settings.Find("ErrorMessage") as Title;

            var gpuAccelerationOption = new Option()
            {
                DisplayMemeber = "GPU Accelerated",
                ValueMemeber = "GpuAccelerated"
            };

            // The GPU option is offered only when a device is found. When none is found but
            // GpuAccelerated is already saved, the option is still added below so the saved value
            // remains in the list, and the error title is made visible.
            if (gpuSupported && !acceleratorCombo.Options.Contains(gpuAccelerationOption))
                acceleratorCombo.Options.Add(gpuAccelerationOption);

            if (!gpuSupported && acceleratorCombo.Value == "GpuAccelerated")
            {
                message.Caption = noGpuError;
                acceleratorCombo.Options.Add(gpuAccelerationOption);
                message.Visible = true;
            }
            else message.Visible = false;


            var useEnv = settings.Find(ATTR_USE_ENVIRONMENT_VARIABLES) as CheckBox;
            var useServerVariables = settings.Find(ATTR_USE_SERVER_VARIABLES) as CheckBox;

            var pythonPath = settings.Find(ATTR_PYTHON_PATH) as TextBox;
            var pythonHome = settings.Find(ATTR_PYTHON_HOME) as TextBox;
            var pythonDLL = settings.Find(ATTR_PYTHON_DLL) as TextBox;

            var pythonPathVar = settings.Find(ATTR_PYTHON_PATH_VAR) as VariableBox;
            var pythonHomeVar = settings.Find(ATTR_PYTHON_HOME_VAR) as VariableBox;
            var pythonDLLVar = settings.Find(ATTR_PYTHON_DLL_VAR) as VariableBox;

            var file = settings.Find(ATTR_FILE) as FileUpload;
            var globalsGrid = settings.Find(ATTR_GLOBALS_GRID) as Grid;

            // Visibility rules: with environment variables every path field is hidden; otherwise
            // server variables show the variable boxes and hide the text boxes, and the reverse
            // without them. With GpuAccelerated only PythonHome is shown and required, since that
            // path needs nothing but python.exe under PythonHome.
            if (!useEnv.Value)
            {
                useServerVariables.Visible = true;

                if (useServerVariables.Value)
                {
                    pythonHomeVar.Required = pythonHomeVar.Visible = true;
                    pythonPathVar.Required = pythonPathVar.Visible = acceleratorCombo.Value != "GpuAccelerated";
                    pythonDLLVar.Required = pythonDLLVar.Visible = acceleratorCombo.Value != "GpuAccelerated";

                    pythonHome.Visible = pythonHome.Required = false;
                    pythonPath.Visible = pythonPath.Required = false;
                    pythonDLL.Visible = pythonDLL.Required = false;
                }
                else
                {
                    pythonHome.Visible = pythonHome.Required = true;
                    pythonPath.Visible = pythonPath.Required = acceleratorCombo.Value != "GpuAccelerated";
                    pythonDLL.Visible = pythonDLL.Required = acceleratorCombo.Value != "GpuAccelerated";

                    pythonHomeVar.Visible = pythonHomeVar.Required = false;
                    pythonPathVar.Visible = pythonPathVar.Required = false;
                    pythonDLLVar.Visible = pythonDLLVar.Required = false;
                }
            }
            else
            {
                useServerVariables.Visible = false;

                pythonHome.Visible = pythonHome.Required = false;
                pythonPath.Visible = pythonPath.Required = false;
                pythonDLL.Visible = pythonDLL.Required = false;

                pythonHomeVar.Visible = pythonHomeVar.Required = false;
                pythonPathVar.Visible = pythonPathVar.Required = false;
                pythonDLLVar.Visible = pythonDLLVar.Required = false;
            }

            // The globals grid is hidden for GpuAccelerated because the subprocess path neither
            // reads nor saves globals.
            if (acceleratorCombo.Value != "GpuAccelerated")
                globalsGrid.Visible = true;
            else
                globalsGrid.Visible = false;

            // An empty File is put in when nothing is uploaded so file.Value.Name can be read; the
            // parsing block below runs only when Content is non-null.
            file.Value = file.Value ?? new File();
            var zipName = file.Value.Name;
            var bytes = file.Value?.Content;
            file.HelpText = "";

            Grid inputsGrid = settings.Find(ATTR_INPUTS_GRID) as Grid;
            inputsGrid.DisableDelete = true;
            inputsGrid.DisableInsert = true;
            // Every parent output name becomes a mapping choice, with the same text for display
            // and value.
            DropDown mapping = inputsGrid.Columns.First(s => s.Key == ATTR_INPUT_MAPPING) as DropDown;
            mapping.Options = ParentOutputs.Select(l => new Option { DisplayMemeber = l.Name, ValueMemeber = l.Name }).ToList();


            Regex pyExtension = new Regex(@".py$");
            if (inputsGrid != null && bytes != null)
            {
                var fileName = file.Value.Name;
                if (pyExtension.IsMatch(fileName))
                {

                    List<string> inputs = new List<string>();
                    string script = "";
                    ParsePython(bytes, out script, out inputs);

                    // Existing rows are kept only when their Name is still an input of the new
                    // script, so saved mappings survive a re-upload while rows of removed inputs
                    // drop out.
                    var rows = new JArray();
                    var temp = inputsGrid.Rows?.ToList() ?? new List<IDictionary<string, object>>();
                    foreach (IDictionary<string, object> inputsGridRows in temp)
                    {
                        if (inputs.Contains(inputsGridRows["Name"].ToString())) rows.Add(JObject.FromObject(inputsGridRows));
                    }
                    // Each input with no row yet gets a row with an empty mapping, inserted at its
                    // script position or at the end if the list is shorter.
                    foreach (string input in inputs)
                    {
                        bool exist = false;
                        foreach (JObject row in rows.Children<JObject>())
                        {
                            Dictionary<string, object> jo_dict = row.ToObject<Dictionary<string, object>>();
                            if (jo_dict.ContainsKey("Name") && jo_dict["Name"].ToString() == input)
                            {
                                exist = true;
                                break;
                            }
                        }
                        if (!exist)
                        {
                            JObject toAdd = new JObject();
                            toAdd.Add("Name", input);
                            toAdd.Add("Mapping", "");
                            // Example: inputs [a, b, c] with kept rows [a, c]; b is missing, its
                            // index 1 is below the row count 2, so it goes in at 1, giving [a, b,
                            // c]. For c missing from [a, b], index 2 equals the count and c is
                            // appended.
                            int newIDx = inputs.IndexOf(input) < rows.Count ? inputs.IndexOf(input) : rows.Count;
                            rows.Insert(newIDx, toAdd);
                        }
                    }
                    // The grid value is replaced by the rebuilt rows as JSON text.
                    inputsGrid.Value = rows.ToString();
                }
                else
                {
                    // A file whose name fails the .py pattern gets a help message, and the
                    // settings are populated again from the saved parameters.
                    file.HelpText = "Please select a valid Python file with extension .py";
                    file = null;
                    new Populator(parameters, populateGridData: true).Populate(settings);
                }
            }
            return settings.ToString();
        }

        /// <summary>
        /// Every endpoint gets the parent outputs as its input attributes.
        /// </summary>
        public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            return ParentOutputs;
        }

        /// <summary>
        /// Output attributes exist only for the Output endpoint and only when PayloadChange is set.
        /// With AppendToExisting the list starts with the parent outputs; each outputs-grid row
        /// then adds an attribute whose type comes from Enum.Parse on the Type column, which throws
        /// for a name that Types lacks.
        /// </summary>
        public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            if (endpoint == OutputEndpoint)
            {
                if (parameters.ContainsKey(PayloadChangeOption))
                {

                    var payload = parameters[PayloadChangeOption];
                    List<Attribute> attributes = new List<Attribute>();
                    if (payload == PayloadChangeAppendToExisting)
                    {
                        attributes.AddRange(ParentOutputs);
                    }
                    if (parameters.ContainsKey(ATTR_OUTPUTS_GRID))
                    {
                        var outputGrid = new Grid { Value = parameters[ATTR_OUTPUTS_GRID] };
                        foreach (IDictionary<string, object> outputRows in outputGrid.Rows)
                        {
                            if (!attributes.Cast<object>().Contains(outputRows["Name"]))
                            {
                                attributes.Add(new Attribute((string)outputRows["Name"], (Types)Enum.Parse(typeof(Types), (string)outputRows[ATTR_OUTPUT_TYPE])));
                            }
                        }
                    }
                    return attributes;
                }
            }
            return new Attribute[] { };
        }

        /// <summary>
        /// Sets config from the parameters so the properties read them, then collects one message
        /// per problem; an empty array means the parameters are valid. With GpuAccelerated the
        /// Python path and DLL are not required, only PythonHome.
        /// </summary>
        public string[] Validate(IDictionary<string, string> parameters)
        {
            config = new Configuration { Parameters = parameters };
            var errors = new List<string>();
            if (!UseEnvironmentVariables)
            {
                // Server variables switch each check to the variable-name key. For example, with
                // UseServerVariables on, an empty PythonHomeVariable gives "Python Home is empty"
                // even when PythonHome text is filled.
                if (string.IsNullOrWhiteSpace(config[UseServerVariables ? ATTR_PYTHON_HOME_VAR : ATTR_PYTHON_HOME])) errors.Add("Python Home is empty");
                if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[UseServerVariables ? ATTR_PYTHON_PATH_VAR : ATTR_PYTHON_PATH])) errors.Add("Python Path is empty");
                if (Accelerator != "GpuAccelerated" && string.IsNullOrWhiteSpace(config[UseServerVariables ? ATTR_PYTHON_DLL_VAR : ATTR_PYTHON_DLL])) errors.Add("Python DLL Path is empty");
            }
            if (string.IsNullOrWhiteSpace(config[ATTR_FILE])) errors.Add("Python file is not uploaded");

            if (!hasCudaGpu() && config["Accelerator"] == "GpuAccelerated") errors.Add(noGpuError);

            return errors.ToArray();
        }

        /// <summary>
        /// Stores the configuration, fails at once if GPU is chosen without a CUDA device, starts
        /// the embedded engine on the CPU path, then loads the script, globals, input mappings and
        /// outputs into fields. On the GPU path it also writes the sys.argv form of the script to a
        /// cache file.
        /// </summary>
        public void Create(Configuration configuration)
        {
            config = configuration;

            if (!hasCudaGpu() && Accelerator == "GpuAccelerated") throw new Exception(noGpuError);

            if (Accelerator != "GpuAccelerated")
            {
                // The pythonnet engine is process-wide: once any agent has initialised it, these
                // paths are not set again and the running engine is shared. With environment
                // variables the DLL, home and path properties are left unassigned.
                if (!global::Python.Runtime.PythonEngine.IsInitialized)
                {
                    if (!UseEnvironmentVariables)
                    {
                        string _PythonHome = string.Empty;
                        string _PythonPath = string.Empty;
                        string _PythonDLL = string.Empty;

                        if (UseServerVariables)
                        {
                            _PythonHome = GetVariableValue(config[ATTR_PYTHON_HOME_VAR]);
                            _PythonPath = GetVariableValue(config[ATTR_PYTHON_PATH_VAR]);
                            _PythonDLL = GetVariableValue(config[ATTR_PYTHON_DLL_VAR]);
                        }
                        else
                        {
                            _PythonHome = config[ATTR_PYTHON_HOME];
                            _PythonPath = config[ATTR_PYTHON_PATH];
                            _PythonDLL = config[ATTR_PYTHON_DLL];
                        }


                        // The DLL must be assigned before Initialize, since it names the library
                        // the runtime loads.
                        global::Python.Runtime.Runtime.PythonDLL = _PythonDLL;
                        global::Python.Runtime.PythonEngine.PythonHome = _PythonHome;
                        global::Python.Runtime.PythonEngine.PythonPath = _PythonPath;
                    }
                }


                if (!global::Python.Runtime.PythonEngine.IsInitialized)
                {
                    // Initialize is followed by BeginAllowThreads, which releases the GIL from
                    // this thread so Receive can take it later through Py.GIL() from whichever
                    // thread delivers events.
                    global::Python.Runtime.PythonEngine.Initialize();
                    global::Python.Runtime.PythonEngine.BeginAllowThreads();
                }
            }

            // The File parameter holds the uploaded file as JSON; its Content feeds ParsePython
            // and, on the GPU path, its Name becomes part of the cache file name.
            var zipFile = config[ATTR_FILE];
            if (!string.IsNullOrEmpty(zipFile))
            {
                var file = File.Parse(config[ATTR_FILE]);

                inputs = new List<string>();
                globals = new List<string>();
                cachedGlobals = new Dictionary<string, object>();
                script = "";
                ParsePython(file.Content, out script, out inputs);

                Grid globalsGrid = new Grid { Value = config[ATTR_GLOBALS_GRID] };
                // Each globals row adds its name with a null cached value; a name listed twice
                // makes Dictionary.Add throw and Create fail.
                foreach (IDictionary<string, object> inputsGridRows in globalsGrid.Rows)
                {
                    globals.Add(inputsGridRows["Name"].ToString());
                    cachedGlobals.Add(inputsGridRows["Name"].ToString(), null);
                }
            }

            mappingDict = new Dictionary<string, string>();
            Grid inputsGrid = new Grid { Value = config[ATTR_INPUTS_GRID] };
            foreach (IDictionary<string, object> inputsGridRows in inputsGrid.Rows)
            {
                // Rows keep their grid order; a duplicate input name makes Dictionary.Add throw.
                mappingDict.Add(inputsGridRows["Name"].ToString(), inputsGridRows[ATTR_INPUT_MAPPING].ToString());
            }

            outputs = new Dictionary<string, string>();
            Grid outputsGrid = new Grid { Value = config[ATTR_OUTPUTS_GRID] };
            foreach (IDictionary<string, object> outputRows in outputsGrid.Rows)
            {
                outputs.Add(outputRows["Name"].ToString(), outputRows[ATTR_OUTPUT_TYPE].ToString());
            }
            // Makes the next CPU-path Receive load the pickled globals before its first script
            // run.
            firstRun = true;

            if (Accelerator == "GpuAccelerated")
            {
                // MapInputs is given no event here because the GPU branch only numbers the input
                // lines as sys.argv entries.
                script = MapInputs(script, mappingDict, null);

                // The check is textual: any occurrence of "import sys" in the script prevents the
                // extra import.
                if (!script.Contains("import sys"))
                {
                    script = "import sys\n" + script;
                }

                // The cache file is named after the uploaded file, behind a prefix of this agent's
                // own, so agents that upload files with the same name keep their own scripts.
                filePath = this.cachePath + "\\" + Guid.NewGuid().ToString("N") + "_" + (string)JObject.Parse(zipFile)["Name"];

                try
                {
                    // A failed write stops Create with the cause in the message, so the agent
                    // never runs without its cache file.
                    System.IO.File.WriteAllText(filePath, script);
                }
                catch (Exception e)
                {
                    throw new Exception("Error creating cache file: " + e.Message);
                }
            }
        }

        /// <summary>
        /// Start and Destroy have no work; setup happens in Create and processing in Receive.
        /// </summary>
        public void Start()
        {

        }

        public void Destroy()
        {

        }

        #endregion

        #region [ IReceivingAgent Interface Implementation ]

        /// <summary>
        /// Builds one output event per input event and publishes the batch once. GPU events run
        /// python.exe on the cache file with the mapped fields as arguments; CPU events run the
        /// mapped script in the embedded engine. A failing CPU event publishes an error and is left
        /// out, while the other events still go through.
        /// </summary>
        public void Receive(string endpointName, JArray events)
        {

            JArray outputEvents = new JArray();
            string initialScript = "";
            if (events.Count > 0)
            {
                foreach (JObject evt in events)
                {
                    JObject outputEvent = new JObject();
                    // Copied fields come first, and outputs below are added only for absent keys,
                    // so an input field wins over a script output of the same name.
                    if (config[PayloadChangeOption] == PayloadChangeAppendToExisting)
                    {
                        foreach (KeyValuePair<string, JToken> entry in evt)
                        {
                            outputEvent.Add(entry.Key, entry.Value);
                        }
                    }

                    if (Accelerator == "GpuAccelerated")
                    {
                        // PythonHome is resolved for every event, so a changed server or
                        // environment variable takes effect without running Create again.
                        string _PythonHome = string.Empty;

                        if (!UseEnvironmentVariables)
                        {
                            if (UseServerVariables)
                            {
                                _PythonHome = GetVariableValue(config[ATTR_PYTHON_HOME_VAR]);
                            }
                            else
                            {
                                _PythonHome = config[ATTR_PYTHON_HOME];
                            }
                        }
                        else _PythonHome = Environment.GetEnvironmentVariable("PYTHONHOME");

                        List<string> arguments = new List<string>();
                        // Arguments are taken in the mapping dictionary's order. They must line up
                        // with the sys.argv numbering that MapInputs gave the input lines in
                        // script order. A missing event field gives an empty argument.
                        foreach (KeyValuePair<string, string> mapping in mappingDict)
                        {
                            arguments.Add(evt[mapping.Value]?.ToString() ?? "");
                        }

                        // The interpreter is python.exe under PythonHome. With environment
                        // variables, PythonHome is the process's PYTHONHOME variable.
                        var pythonFile = String.Format(@"{0}\python.exe", _PythonHome);
                        // Output is redirected so it can be parsed; no shell and no window are
                        // used.
                        var cmd = new Process
                        {
                            StartInfo = new ProcessStartInfo
                            {
                                FileName = pythonFile,
                                RedirectStandardOutput = true,
                                UseShellExecute = false,
                                CreateNoWindow = true
                            }
                        };
                        // The cache file path goes first, then each value in double quotes with
                        // inner quotes escaped by a backslash. For example, He said "hi" is passed
                        // as "He said \"hi\"", which the script reads as sys.argv[1] if it is the
                        // first mapping.
                        cmd.StartInfo.Arguments += " \"" + this.filePath + "\"";
                        foreach (string argument in arguments)
                        {
                            cmd.StartInfo.Arguments += " \"" + argument.Replace("\"", "\\\"") + "\"";
                        }

                        cmd.Start();
                        // ReadToEnd blocks until the child closes its output, so each event waits
                        // for its script to finish.
                        var result = cmd.StandardOutput.ReadToEnd();

                        if (!string.IsNullOrEmpty(result))
                        {
                            // Output is trimmed and split on \r\n only. For example,
                            // "temp:21\r\nok:1\r\n" gives ["temp:21", "ok:1"].
                            string[] outputVals = result.Trim().Split(new[] { "\r\n" }, StringSplitOptions.None);

                            Dictionary<string, string> consoleOutput = new Dictionary<string, string>();
                            foreach (string output in outputVals)
                            {
                                try
                                {
                                    // The name is the text before the first colon and the value is
                                    // the text between the first and second colons, so
                                    // "time:12:30" gives time = "12". A line with no colon is
                                    // rejected with the message below, and the first line for a
                                    // name wins.
                                    string[] parsedOutput = output.Split(':');
                                    if (!consoleOutput.ContainsKey(parsedOutput[0])) consoleOutput.Add(parsedOutput[0], parsedOutput[1]);
                                }
                                catch (IndexOutOfRangeException)
                                {
                                    throw new Exception("Output variable/s not found. Please verify that your script print the output in the following format: print({VariableName}:{VariableValue})");
                                }
                            }


                            // Every configured output gets a key. An output the script did not
                            // print is published as an empty string, unless the appended input
                            // payload holds that name. When the output is empty, no output fields
                            // are added at all.
                            foreach (KeyValuePair<string, string> output in outputs)
                            {
                                if (consoleOutput.ContainsKey(output.Key))
                                {
                                    if (!outputEvent.ContainsKey(output.Key)) outputEvent.Add(output.Key, consoleOutput[output.Key]);
                                }
                                else
                                {
                                    if (!outputEvent.ContainsKey(output.Key)) outputEvent.Add(output.Key, "");
                                }
                            }
                        }
                        // The event is added even when the script printed nothing, in which case
                        // it holds only the copied input fields or is empty.
                        outputEvents.Add(outputEvent);
                    }
                    else
                    {
                        // Input values are placed into the script only when it has input lines,
                        // and the pickle save code is appended only when globals are configured.
                        initialScript = inputs.Count > 0 ? MapInputs(script, mappingDict, evt) : script;

                        initialScript = globals.Count > 0 ? GlobalsSaveInsert(initialScript) : initialScript;
                        using (global::Python.Runtime.Py.GIL())
                        {
                            // On the first event, GlobalsLoad runs in a throwaway scope to
                            // unpickle saved globals from data_{UniqueId}.json, and each name it
                            // defines is cached. This step is outside the try below, so a failure
                            // here leaves Receive.
                            if (firstRun)
                            {
                                using (var scope = global::Python.Runtime.Py.CreateScope())
                                {
                                    scope.Exec(GlobalsLoad());
                                    foreach (string global in globals)
                                    {
                                        if (scope.TryGet(global, out global::Python.Runtime.PyObject thevalue)) cachedGlobals[global] = thevalue;
                                    }
                                }
                                firstRun = false;
                            }

                            // A new scope per event keeps script variables from carrying over
                            // between events; only the cached globals are passed forward.
                            using (var scope = global::Python.Runtime.Py.CreateScope())
                            {
                                try
                                {
                                    if (cachedGlobals.Count > 0)
                                    {
                                        foreach (KeyValuePair<string, object> cached in cachedGlobals)
                                        {
                                            scope.Set(cached.Key, cached.Value);
                                        }
                                    }
                                    scope.Exec(initialScript);

                                    foreach (KeyValuePair<string, string> output in outputs)
                                    {
                                        // Each configured output is read from the scope and
                                        // converted by ConvertValue; a missing variable gives an
                                        // empty string, and a failed conversion sends the event to
                                        // the catch below.
                                        if (scope.TryGet(output.Key, out global::Python.Runtime.PyObject thevalue))
                                        {
                                            if (!outputEvent.ContainsKey(output.Key)) outputEvent.Add(output.Key, JToken.FromObject(ConvertValue(thevalue, output.Value)) ?? "");
                                        }
                                        else
                                        {
                                            if (!outputEvent.ContainsKey(output.Key)) outputEvent.Add(output.Key, "");
                                        }
                                    }

                                    // Globals are cached again only after a successful run, so a
                                    // failed event leaves the previous values for the next one.
                                    foreach (string global in globals)
                                    {
                                        if (scope.TryGet(global, out global::Python.Runtime.PyObject thevalue)) cachedGlobals[global] = thevalue;
                                    }

                                    outputEvents.Add(outputEvent);
                                }

                                catch (Exception ex)
                                {
                                    // The error carries the exception's message and its inner
                                    // message, or an empty string when there is no inner
                                    // exception.
                                    OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "Receive", ex.Message, ex.InnerException?.Message ?? ""));
                                }
                            }
                        }
                    }
                }
            }

            // An empty batch or one in which every event failed publishes nothing.
            if (outputEvents.Count > 0)
                this.OnPublish?.Invoke(this, new OnPublishArgs(outputEvents, OutputEndpoint));
        }

        /// <summary>
        /// Splits on newline only, drops lines whose first non-blank character is #, and records as
        /// an input every line that inputLine matches, the lines MapInputs rewrites. The name is the
        /// text before the first '='. For example, "speed = input()" and "speed = float(input())"
        /// add speed. A trailing newline is added to every kept line.
        /// </summary>
        public void ParsePython(byte[] bytes, out string script, out List<string> inputs)
        {
            script = "";
            inputs = new List<string>();
            var newLine = "\n";
            try
            {
                // The bytes are read as UTF-8, and any failure, such as null bytes, is rethrown
                // with the "Error parsing Python" prefix.
                string textFile = System.Text.Encoding.UTF8.GetString(bytes, 0, bytes.Length);
                // Splitting on '\n' alone leaves '\r' at the end of CRLF lines, so they come out
                // as "\r\n" after the newline is added. A text ending in a newline yields a final
                // empty element, which adds one more newline.
                string[] lines = textFile.Split('\n');
                foreach (string line in lines)
                {
                    if (!line.TrimStart().StartsWith("#"))
                    {
                        if (inputLine.IsMatch(line))
                        {
                            var varName = line.Split('=')[0].Trim();
                            inputs.Add(varName);
                        }

                        script = script + line + newLine;
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception("Error parsing Python: " + e.Message);
            }
        }

        /// <summary>
        /// Rewrites each line that inputLine matches and copies every other line, adding a newline
        /// after each. With GpuAccelerated the input call becomes numbered sys.argv entries
        /// starting at 1, since sys.argv[0] is the script path: "a = input()" and "b =
        /// float(input())" become "a = sys.argv[1]" and "b = float(sys.argv[2])". Otherwise the
        /// call is replaced by the event value as a string literal.
        /// </summary>
        public string MapInputs(string script, Dictionary<string, string> mappingDict, JObject evt)
        {
            string[] lines = script.Split('\n');

            string newScript = "";
            int paramsCount = 1;
            foreach (string line in lines)
            {
                if (inputLine.IsMatch(line))
                {
                    var varName = line.Split('=')[0].Trim();
                    string newLine = "";
                    if (Accelerator == "GpuAccelerated")
                    {
                        // If one line holds two input() calls, both get the same sys.argv index,
                        // and the counter still moves on by one.
                        newLine = inputInner.Replace(line, "sys.argv[" + paramsCount + "]");
                        paramsCount++;
                    }
                    else
                    {
                        // The event value is placed into the script as a quoted Python string
                        // literal, not as raw code, so it always reaches the script as text. For
                        // example, the field value it's a\b becomes 'it\'s a\\b'. The event field
                        // is looked up through the mapping, so each input variable must have a
                        // mapping; a field the event lacks gives an empty string.
                        string literal = ToPythonString(evt[mappingDict[varName]]);
                        // The evaluator returns the literal as it stands, so a '$' in the event
                        // value is not read as a Regex substitution pattern.
                        newLine = inputInner.Replace(line, match => literal);
                    }
                    newScript = newScript + newLine + "\n";
                }
                else
                {
                    newScript = newScript + line + "\n";
                }
            }
            return newScript;
        }

        /// <summary>
        /// Builds a single-quoted Python literal. Backslashes are escaped first so the escapes
        /// added after them are not doubled; a C# null token gives ''.
        /// </summary>
        private static string ToPythonString(JToken value)
        {
            string text = value?.ToString() ?? "";
            return "'" + text.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n") + "'";
        }

        /// <summary>
        /// Builds a Python snippet that imports pickle, opens data_{UniqueId}.json in binary read
        /// mode from the Python process's working directory, unpickles a dictionary and assigns
        /// each configured global present in it through globals(). For example, with UniqueId 7 it
        /// opens 'data_7.json'. A missing file raises IOError, which the snippet catches and
        /// reports with a print.
        /// </summary>
        public string GlobalsLoad()
        {
            List<string> newScript = new List<string>();
            string importCommand = "import pickle";
            newScript.Add(importCommand);
            string fileLoad = "try:";
            newScript.Add(fileLoad);
            newScript.Add(String.Format("    with open('data_{0}.json','rb') as ralvavikInfile:", UniqueId));
            string readLoad = "        ralvavikGlobalVariableData = pickle.load(ralvavikInfile)";
            newScript.Add(readLoad);
            foreach (string global in globals)
            {
                newScript.Add("    if '" + global + "' in ralvavikGlobalVariableData:");
                newScript.Add("        globals()['" + global + "'] = ralvavikGlobalVariableData['" + global + "']");
            }
            string exceptionScript = "except IOError:";
            newScript.Add(exceptionScript);
            string exceptionPrintCommand = "    print('Globals File not found')";
            newScript.Add(exceptionPrintCommand);
            return string.Join("\n", newScript);
        }

        /// <summary>
        /// Puts "import pickle" first, then the run of leading lines that importLine matches,
        /// stopping at the first line that does not match. The rest of the script follows, then
        /// code that collects each configured global from globals() into a dictionary and pickles
        /// it to the same data_{UniqueId}.json that GlobalsLoad reads. A configured global the
        /// script never defines raises KeyError there, which Receive reports as an error.
        /// </summary>
        public string GlobalsSaveInsert(string script)
        {
            string[] lines = script.Split('\n');

            List<string> newScript = new List<string>();
            string piecesOff = string.Empty;

            string importCommand = "import pickle";
            newScript.Add(importCommand);
            foreach (string line in lines)
            {
                if (importLine.IsMatch(line))
                {
                    newScript.Add(line);
                    piecesOff += line;
                }
                else
                {
                    break;
                }
            }

            // The collected leading lines are removed from the body so they are not placed twice.
            newScript.Add(!String.IsNullOrEmpty(piecesOff) ? script.Replace(piecesOff, string.Empty) : script);
            string vars = "saveRalvaVikGlobalVariable={}";
            newScript.Add(vars);
            foreach (string global in globals)
            {
                newScript.Add("saveRalvaVikGlobalVariable['" + global + "'] = globals()['" + global + "']");
            }
            newScript.Add(String.Format("with open('data_{0}.json','wb') as ralvavikOutfile:", UniqueId));
            string writeCommand = "    pickle.dump(saveRalvaVikGlobalVariable, ralvavikOutfile)";
            newScript.Add(writeCommand);
            return string.Join("\n", newScript);
        }

        /// <summary>
        /// Builds one script that holds the GlobalsLoad snippet, with its own not-found message,
        /// between the leading import lines and the body, followed by the same pickle save code as
        /// GlobalsSaveInsert.
        /// </summary>
        public string GlobalsInsert(string script)
        {
            string[] lines = script.Split('\n');
            List<string> newScript = new List<string>();
            string piecesOff = string.Empty;

            foreach (string line in lines)
            {
                if (importLine.IsMatch(line))
                {
                    newScript.Add(line);
                    piecesOff += line;
                }
                else
                {
                    break;
                }
            }

            string importCommand = "import pickle";
            newScript.Add(importCommand);
            string fileLoad = "try:";
            newScript.Add(fileLoad);
            newScript.Add(String.Format("    with open('data_{0}.json','rb') as ralvavikInfile:", UniqueId));
            string readLoad = "        ralvavikGlobalVariableData = pickle.load(ralvavikInfile)";
            newScript.Add(readLoad);
            foreach (string global in globals)
            {
                newScript.Add("    if '" + global + "' in ralvavikGlobalVariableData:");
                newScript.Add("        globals()['" + global + "'] = ralvavikGlobalVariableData['" + global + "']");
            }
            string exceptionScript = "except IOError:";
            newScript.Add(exceptionScript);
            string exceptionPrintCommand = "    print('File not found')";
            newScript.Add(exceptionPrintCommand);

            newScript.Add(!String.IsNullOrEmpty(piecesOff) ? script.Replace(piecesOff, string.Empty) : script);
            string vars = "saveRalvaVikGlobalVariable={}";
            newScript.Add(vars);
            foreach (string global in globals)
            {
                newScript.Add("saveRalvaVikGlobalVariable['" + global + "'] = globals()['" + global + "']");
            }
            newScript.Add(String.Format("with open('data_{0}.json','wb') as ralvavikOutfile:", UniqueId));
            string writeCommand = "    pickle.dump(saveRalvaVikGlobalVariable, ralvavikOutfile)";
            newScript.Add(writeCommand);

            return string.Join("\n", newScript);
        }

        /// <summary>
        /// Converts through the Python object's string form with Convert, which uses the current
        /// culture. For example, Python's True gives "True", which ToBoolean accepts, while "3.5"
        /// for Int throws a FormatException that Receive reports as an error. Any other type name
        /// returns the string itself.
        /// </summary>
        private object ConvertValue(global::Python.Runtime.PyObject value, string type)
        {
            switch (type)
            {
                case "Int":
                    return Convert.ToInt32(value.ToString());
                case "Long":
                    return Convert.ToInt64(value.ToString());
                case "Boolean":
                    return Convert.ToBoolean(value.ToString());
                case "DateTime":
                    return Convert.ToDateTime(value.ToString());
                case "Double":
                    return Convert.ToDouble(value.ToString());
                default:
                    return value.ToString();
            }
        }

        /// <summary>
        /// Probes for CUDA by creating and disposing a context on the default device; any
        /// exception, including a missing driver, counts as no GPU.
        /// </summary>
        private bool hasCudaGpu()
        {
            try
            {
                var ctx = new CudaContext();
                ctx.Dispose();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion
    }
}
