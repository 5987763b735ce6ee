/*
 * Runs an uploaded Python script through Python.NET on each poll and publishes selected script
 * variables as one JSON record. Create points Python.NET at the Python library and starts the
 * interpreter if it is not yet running, strips comment lines from the uploaded file, and reads the
 * globals and outputs grids into fields that Poll uses. Poll appends code that pickles the named
 * globals to a per-agent file, loads that file on the first poll, and carries the values between
 * runs in a cache of Python objects. Validate and GetConfigurationTemplate check and shape the
 * settings form, and GetOutputAttributes declares the output fields.
 */
using Python.Runtime;
using System;
using System.Collections.Generic;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using Newtonsoft.Json.Linq;
using System.Linq;
using File = XMIoT.Framework.Settings.File;
using System.IO;
using Newtonsoft.Json;
using System.Text.RegularExpressions;
using ManagedCuda;

namespace RalvaVik.Python
{
	public class Listener : IAgent, IPollingAgent, IPublishesError
    {
		#region fields

		private const string InputEndpoint = "Input";
		private const string OutputEndpoint = "Output";

		private const string ATTR_PYTHON_HOME = "PythonHome";
		private const string ATTR_PYTHON_PATH = "PythonPath";
		private const string ATTR_PYTHON_VERSION = "PythonVersion";
		private const string ATTR_FILE = "File";
		private const string ATTR_INPUTS_GRID = "InputsGrid";
		private const string ATTR_GLOBALS_GRID = "GlobalsGrid";
		private const string ATTR_USE_ENVIRONMENT_VARIABLES = "UseEnvironmentVariables";
		private const string ATTR_INPUT_NAME = "Name";
		private const string ATTR_INPUT_MAPPING = "Mapping";
		private const string ATTR_OUTPUTS_GRID = "OutputsGrid";
		private const string ATTR_OUTPUT_NAME = "Name";
		private const string ATTR_OUTPUT_TYPE = "Type";
		private const string ATTTR_ZIP = "Zip";

		/// <summary>
		/// GetOutputAttributes declares fields only when the parameters contain this key; its value
		/// is not read there.
		/// </summary>
		private const string PayloadChangeOption = "PayloadChange";
		private const string PayloadChangeNew = "New";
		private const string PayloadChangeAppendToExisting = "AppendToExisting";

		#endregion fields

		#region properties

		/// <summary>
		/// Embedded in the pickle file name data_{UniqueId}.json, so agents with different ids keep
		/// separate saved globals.
		/// </summary>
		public long UniqueId { get; set; }

		#endregion
		
		#region events

		public event EventHandler<OnPublishArgs> OnPublish;
		public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
		public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
		public event EventHandler<OnErrorArgs> OnPublishError;

		#endregion events
		
		#region methods
		public void Create(Configuration configuration)
        {
            config = configuration;
                        
            string path = config[ATTR_PYTHON_HOME];
			string pyPath = config[ATTR_PYTHON_PATH];
            // Dots are removed to build the library name, e.g. "3.9" gives "39" and the file
            // "Python39.dll"; a blank setting falls back to "37".
            string pyVersion = !string.IsNullOrWhiteSpace(config[ATTR_PYTHON_VERSION]) ? config[ATTR_PYTHON_VERSION].Replace(".", "") : "37";
            
			// The library path can only be chosen before the engine starts, so a second agent in
			// the same process reuses whatever the first one loaded.
			if (!PythonEngine.IsInitialized)
				if (!UseEnvironmentVariables && !string.IsNullOrEmpty(path)) Runtime.PythonDLL = System.IO.Path.Combine(path, "Python" + pyVersion + ".dll");
				else if (UseEnvironmentVariables) Runtime.PythonDLL = System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("PYTHONHOME", EnvironmentVariableTarget.Process), "Python" + pyVersion + ".dll");

			if (!string.IsNullOrEmpty(path) && !UseEnvironmentVariables)
            {
                PythonEngine.PythonHome = path;
            }

            if (!string.IsNullOrEmpty(pyPath) && !UseEnvironmentVariables)
            {
                PythonEngine.PythonPath = pyPath;
            }

            // BeginAllowThreads releases the GIL held by the initializing thread; Poll's Py.GIL()
            // then reacquires it.
            if (!PythonEngine.IsInitialized)
            {
                PythonEngine.Initialize();
                PythonEngine.BeginAllowThreads();
            }

			//Check Python file and load if already existing
			string pyFile = config[ATTR_FILE];
            // With no file configured, globals, cachedGlobals and script keep their earlier
            // values.
            if (!string.IsNullOrEmpty(pyFile))
            {
				var file = File.Parse(config[ATTR_FILE]);

                inputs = new List<string>();
                globals = new List<string>();
                cachedGlobals = new Dictionary<string, object>();
                script = "";

				ParsePython(file.Content, out script);

				// Setup globals based on grid
				var gridGlobals = new Grid() { Value = config[ATTR_GLOBALS_GRID] };
                // Each row's Name becomes a persisted global; its cache entry starts as null until
                // GlobalsLoad or a run fills it. A repeated name makes Dictionary.Add throw.
                foreach (IDictionary<string, object> row in gridGlobals.Rows)
                {
                    globals.Add(row[ATTR_INPUT_NAME].ToString());
                    cachedGlobals.Add(row[ATTR_INPUT_NAME].ToString(), null);
                }
            }

			// Setup outputs based on grid
			outputs = new Dictionary<string, string>();

			// Maps output variable name to its type text for ConvertValue; a repeated name makes
			// Add throw.
			var gridOutputs = new Grid() { Value = config[ATTR_OUTPUTS_GRID] };
            foreach (IDictionary<string, object> row in gridOutputs.Rows)
            {
                outputs.Add(row[ATTR_OUTPUT_NAME].ToString(), row[ATTR_OUTPUT_TYPE].ToString());
            }

			// Makes the next Poll load previously pickled globals before running the script.
			firstRun = true;
		}

		public void Destroy()
		{
		}

		public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
		{
			var config = Settings.Parse(template);

			new Populator(parameters, true).Populate(config);

			var pyPath = config.Find(ATTR_PYTHON_PATH) as TextBox;
			var pyHome = config.Find(ATTR_PYTHON_HOME) as TextBox;
			var useEnv = config.Find(ATTR_USE_ENVIRONMENT_VARIABLES) as CheckBox;
			var pyFile = config.Find(ATTR_FILE) as FileUpload;

			// Python Home and Path are shown and required only when environment variables are not
			// used.
			if (!useEnv.Value) 
                pyPath.Visible = pyHome.Visible = pyPath.Required = pyHome.Required = true;
			else pyPath.Visible = pyHome.Visible = pyPath.Required = pyHome.Required = false;

			pyFile.Value = pyFile.Value ?? new File();
			var pyFileName = pyFile.Value.Name;
			var pyFileBytes = pyFile.Value?.Content;

			pyFile.HelpText = "";
			Regex reg = new Regex(@".py$");
			// The parsed script is discarded; the call only lets decoding failures surface as an
			// exception. It also resets the inputs field.
			if (pyFileBytes != null)
			{
				if (reg.IsMatch(pyFile.Value.Name))
				{
					string script = "";
					ParsePython(pyFileBytes, out script);
				}
				else
				{
					// A file not ending in .py gets this help text and the template is populated
					// again.
					pyFile.HelpText = "Please select a valid Python file with extension .py";
					pyFile = null;
					new Populator(parameters, true).Populate(config);
				}
            }			

			return config.ToString();
		}

		public IEnumerable<XMIoT.Framework.Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
		{
			if(endpoint == OutputEndpoint)
			{
				if(parameters.ContainsKey(PayloadChangeOption))
				{
					List<XMIoT.Framework.Attribute> attributes = new List<XMIoT.Framework.Attribute>();
					if(parameters.ContainsKey(ATTR_OUTPUTS_GRID))
					{
						var grid = new Grid() { Value = parameters[ATTR_OUTPUTS_GRID] };
                        foreach (IDictionary<string, object> row in grid.Rows)
                        {
							// The Type column must hold an exact Types member name, since
							// Enum.Parse is case-sensitive and throws otherwise.
							if(!((IEnumerable<object>)attributes).Contains(row[ATTR_INPUT_NAME]))
								attributes.Add(new XMIoT.Framework.Attribute((string)row[ATTR_INPUT_NAME], (Types)Enum.Parse(typeof(Types), (string)row[ATTR_OUTPUT_TYPE])));
                        }
                    }
					return attributes;
				}
			}
			return Array.Empty<XMIoT.Framework.Attribute>();
		}

		public void Start()
		{
		}

		public string[] Validate(IDictionary<string, string> parameters)
		{
			// Replaces the config field, so UseEnvironmentVariables afterwards reads these
			// parameters.
			config = new Configuration() { Parameters = parameters };
			List<string> messages = new List<string>();

			// Home and path are checked only when the flag parses as false; a missing or
			// non-boolean value skips both checks.
			if (bool.TryParse(config[ATTR_USE_ENVIRONMENT_VARIABLES], out bool b) && b == false)
			{
				if (string.IsNullOrWhiteSpace(config[ATTR_PYTHON_HOME]))
					messages.Add("Python Home is empty");

				if (string.IsNullOrWhiteSpace(config[ATTR_PYTHON_PATH]))
					messages.Add("Python Path is empty");               
			}

			if (string.IsNullOrWhiteSpace(config[ATTR_FILE]))
				messages.Add("Python file is not uploaded");
			return messages.ToArray();
		}

		public void ParsePython(byte[] bytes, out string script)
		{
			script = "";
			inputs = new List<string>();
			const string endLine = "\n";

			try
			{
				// Splitting on '\n' leaves any '\r' in place. Example: "import os\n# note\nx = 1"
				// becomes "import os\nx = 1\n", each kept line followed by a newline.
				string decodedstring = System.Text.Encoding.UTF8.GetString(bytes, 0, bytes.Length);

				var lines = decodedstring.Split('\n');
				foreach (string line in lines)
				{
					if (!line.TrimStart().StartsWith("#"))
					{
						script = script + line + endLine;
                    }
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error parsing Python: " + e.Message);
			}
		}

		#endregion methods
           
		#region fields
		private List<string> inputs;
		private List<string> globals;
		private bool firstRun;
		private Dictionary<string, string> outputs;
		private string script;
		private Dictionary<string, string> mappingDict;
		private Dictionary<string, object> cachedGlobals;
		#endregion fields

		#region PythonProcess
		private Configuration config;

        public bool UseEnvironmentVariables
        {
            get 
			{
				// A missing or unparsable value leaves useEnvVar false.
				bool.TryParse(config[ATTR_USE_ENVIRONMENT_VARIABLES], out bool useEnvVar);
				return useEnvVar;
			}
        }

        public void Poll()
        {
			// Call script here and handle output
			// must fire outside of the GIL (deadlock)

			var output = new JArray();
			string pyScript = script;

			// The save code is appended to a per-call copy, so the stored script stays unchanged.
			pyScript = globals.Count > 0 ? GlobalsSaveInsert(pyScript) : pyScript;
			
			using (Py.GIL())
            {
				// Initial set up of cached global variables from file and script
				if (firstRun)
				{
					// A throwaway scope runs the load code; only the listed names found afterwards
					// are copied into the cache.
					using (PyModule scope = Py.CreateScope())
					{						
						scope.Exec(GlobalsLoad(), null);

						foreach (var input in globals)
						{
							if (scope.TryGet(input, out PyObject value)) cachedGlobals[input] = value;
						}
					}
					firstRun = false;
				}
				using (PyModule scope = Py.CreateScope())
				{
					try
					{
						// Setup previously used variables
						if (cachedGlobals.Count > 0)
						{
							foreach (var item in cachedGlobals)
							{
								// Each run starts from a fresh scope, so carried state comes only
								// from this cache.
								scope.Set(item.Key, item.Value);
							}
						}

						// If the script or the appended pickling code raises, control jumps to the
						// catch, jObject is never added and nothing is published for this poll.
						scope.Exec(pyScript, null);
						var jObject = new JObject();

						foreach (var attribute in outputs)
						{
							if (scope.TryGet(attribute.Key, out PyObject value))
							{
								// A conversion failure, e.g. Python str "3.5" for type "Int",
								// throws and is reported through OnPublishError.
								if (!jObject.ContainsKey(attribute.Key)) jObject.Add(attribute.Key, JToken.FromObject(ConvertValue(value, attribute.Value)) ?? "");
							}
							else
							{
								// If specified output is not found, return empty string
								jObject.Add(attribute.Key, "");
							}
						}

						// Update cached globals before clear
						foreach (var global in globals)
						{
							// Values are cached as PyObject references and set into the next
							// poll's scope.
							if (scope.TryGet(global, out PyObject value)) cachedGlobals[global] = value;
						}

						output.Add(jObject);

					}
					catch (Exception ex)
					{
						// The inner exception message is passed as an empty string when there is
						// none.
						OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "Poll", ex.Message, ex.InnerException?.Message ?? "", null));
					}
				}
			}

			// Publishing happens after the GIL block is left, as the note at the top of Poll
			// requires.
			if (output.Count > 0) OnPublish?.Invoke(this, new OnPublishArgs(output, OutputEndpoint));
		}

		public string GlobalsLoad()
		{
			List<string> pyCodeLines = new List<string>();

			string importList = "import pickle";
			pyCodeLines.Add(importList);

			pyCodeLines.Add("try:");
			// Relative path, so the file is resolved against the Python process's working
			// directory; it holds pickle data despite the .json name.
			pyCodeLines.Add($"    with open('data_{UniqueId}.json','rb') as ralvavikInfile:");
			pyCodeLines.Add("        ralvavikGlobalVariableData = pickle.load(ralvavikInfile)");

			foreach (var input in globals)
			{
				// Each global name is inserted between single quotes as written in the grid.
				pyCodeLines.Add($"    if '{input}' in ralvavikGlobalVariableData:");
				pyCodeLines.Add($"        globals()['{input}'] = ralvavikGlobalVariableData['{input}']");
			}
            // A missing file only prints a message, leaving the globals unset for the first run.
            pyCodeLines.Add("except IOError:");
            pyCodeLines.Add("    print('File not found')");

            return string.Join("\n", pyCodeLines);
		}

		public string GlobalsSaveInsert(string script)
        {
			string[] pyCodeLines = script.Split('\n');
			string importScript = string.Empty;

			List<string> newScript = new List<string>();

			string importList = "import pickle";
			newScript.Add(importList);


			foreach (string line in pyCodeLines)
			{
				// Only consecutive leading lines matching import(...) are lifted; the first
				// non-matching line ends the scan.
				if (importLine.IsMatch(line))
				{
					newScript.Add(line);
					importScript += line;
				}
				else
				{
					break;
				}
			}
			
			// The matched lines are concatenated without newlines, and that combined text is
			// removed from the script body.
			newScript.Add(string.IsNullOrEmpty(importScript) ? script : script.Replace(importScript, string.Empty));
			newScript.Add("saveRalvaVikGlobalVariable={}");
			foreach (var global in globals)
            {
				// For globals ["count"] this yields saveRalvaVikGlobalVariable['count'] =
				// globals()['count'], which raises KeyError if the script never defined count.
				newScript.Add($"saveRalvaVikGlobalVariable['{global}'] = globals()['{global}']");
			}
		
			// Overwrites the per-agent file on every successful run with the current values.
			newScript.Add($"with open('data_{UniqueId}.json','wb') as ralvavikOutfile:");
			newScript.Add("    pickle.dump(saveRalvaVikGlobalVariable, ralvavikOutfile)");

			return string.Join("\n", newScript);
		}

		public string GlobalsInsert(string script)
        {
			// Builds one script that loads saved globals, runs the body and saves them again,
			// instead of Poll's split between GlobalsLoad and GlobalsSaveInsert.
			string[] pyCodeLines = script.Split('\n');

			List<string> newScript = new List<string>();
			string importScript = string.Empty;
			foreach (string line in pyCodeLines)
			{
				if (importLine.IsMatch(line))
				{
					newScript.Add(line);
					importScript += line;
				}
				else
				{
					break;
				}
			}

			string importList = "import pickle";
			newScript.Add(importList);

			// If file does not exist, save will create a new one, else the global variables are loaded
			newScript.Add("try:");
			newScript.Add($"    with open('data_{UniqueId}.json','rb') as ralvavikInfile:");
			newScript.Add("        ralvavikGlobalVariableData = pickle.load(ralvavikInfile)");
			
			foreach (var input in globals)
			{
				newScript.Add($"    if '{input}' in ralvavikGlobalVariableData:");
				newScript.Add($"        globals()['{input}'] = ralvavikGlobalVariableData['{input}']");
			}
			newScript.Add("except IOError:");
			newScript.Add("    print('File not found')");

			// The body runs after the load block so that it sees restored globals.
			newScript.Add(string.IsNullOrEmpty(importScript) ? script : script.Replace(importScript, string.Empty));
			newScript.Add("saveRalvaVikGlobalVariable={}");
			foreach (var global in globals)
			{
				newScript.Add($"saveRalvaVikGlobalVariable['{global}'] = globals()['{global}']");
			}

			newScript.Add($"with open('data_{UniqueId}.json','wb') as ralvavikOutfile:");
			newScript.Add("    pickle.dump(saveRalvaVikGlobalVariable, ralvavikOutfile)");

			return string.Join("\n", newScript);
		}
		/// <summary>
		/// Converts through the Python str() text of the object, e.g. Python True gives "True" and
		/// then true; Double parsing follows the current culture. Unknown type names fall through
		/// to the plain string.
		/// </summary>
		private object ConvertValue(PyObject value, string type)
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
		/// Matches a line containing import(...) with a parenthesised argument, not the plain
		/// "import x" form.
		/// </summary>
		Regex importLine = new Regex(@"import\((.*?)\)");
		#endregion PythonProcess

	}
}
