/*
 * Wires a model served through MLflow into the host's agent pipeline. Mapped incoming events
 * become input rows, the rows go to a model runtime, and the predictions plus a model version
 * label are added to the original events, which are then published on Output. The nested Config
 * reads the parameters (literal URLs or remote variables resolved through OnVariableRequest),
 * fills the model dropdown from the registry and validates against the run's schemas. AALogic is
 * built in Create, resolves the version and checks schemas in InitializeAsync, serves Receive,
 * starts one background version loop, and is cancelled by Destroy.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using Setting = XMIoT.Framework.Settings.Setting;
using Settings = XMIoT.Framework.Settings.Settings;
using Attribute = XMIoT.Framework.Attribute;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using MLFlow.Api;
using MLFlow.Api.RegisteredModels;
using System.Threading.Tasks;
using System.Threading;
using System.Dynamic;
using MLFlow.Api.Models.ModelVersions;
using MLFlow.Api.Runs;

namespace RalvaVik.MLFlow
{
  /// <summary>
  /// Implements only the mapped-receive path, because the plain Receive overload throws, so the
  /// host must deliver every event together with its mapped counterpart.
  /// </summary>
  public class MLFlowActionAgent : IAgent, IUsesVariable, IReceivingAgent, IMapAndReceiveAgent, IPublishesError
  {
    public long UniqueId { get; set; }

    public event EventHandler<OnPublishArgs> OnPublish;

    public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
    public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
    public event EventHandler<OnVariableRequestArgs> OnVariableRequest;
    public event EventHandler<OnErrorArgs> OnPublishError;

    /// <summary>
    /// Created in Create and null before that, which is why Destroy checks it; Receive relies on
    /// Create having succeeded.
    /// </summary>
    private AALogic Logic;

    /// <summary>
    /// Asks the host for a variable's value through OnVariableRequest; the handler fills args.Value
    /// during the synchronous invoke, and that value is returned.
    /// </summary>
    private string GetVariableValue(string variableName)
    {
      var args = new OnVariableRequestArgs(variableName);
      OnVariableRequest?.Invoke(this, args);
      return args.Value;
    }

    /// <summary>
    /// Called by the host to render settings; blocks on the async builder, which never throws for
    /// API problems and instead returns whatever it managed to populate.
    /// </summary>
    public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
    {
      var config = new Config(parameters, this);
      return config.GetConfigurationTemplate(template).GetAwaiter().GetResult();
    }
    /// <summary>
    /// Asks the host for the attributes that parent agents feed into this agent's Input endpoint;
    /// the event handler writes the answer into the args.
    /// </summary>
    private IEnumerable<Attribute> GetParentOutputs()
    {
      var args = new OnRequestParentOutputAttributesArgs(UniqueId, "Input");
      OnRequestParentOutputAttributes?.Invoke(this, args);
      return args.ParentOutputs;
    }

    /// <summary>
    /// Input attributes come straight from the input schema logged with the selected run, which is
    /// looked up by the runId stored in the Model parameter JSON.
    /// </summary>
    public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
    {
      var config = new Config(parameters, this);
      var api = config.GetApi(config.GetApiUrl());
      var (modelName, runid) = config.GetModelInfo();
      var _InputRun = api.GetRunAsync(runid).GetAwaiter().GetResult();
      var InputRun = _InputRun.Run;
      JArray inputSchema = InputRun.GetInputSchema();
      return MLFlowHelper.ReadSchema(inputSchema);
    }

    /// <summary>
    /// Downstream attributes are the parent outputs passed through, then one attribute per column
    /// of the run's output schema, then a string ModelVersion column, matching the properties
    /// ReceiveAllAsync adds to each event.
    /// </summary>
    public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
    {
      var config = new Config(parameters, this);
      var InParentOutputs = GetParentOutputs();
      var api = config.GetApi(config.GetApiUrl());
      var (modelName, runid) = config.GetModelInfo();
      var _OutputRun = api.GetRunAsync(runid).GetAwaiter().GetResult();
      var OutputRun = _OutputRun.Run;
      JArray outputSchema = OutputRun.GetOutputSchema();
      var OutputColumns = MLFlowHelper.ReadSchema(outputSchema);
      
      // Parent outputs stay in the list because ReceiveAllAsync adds properties to the incoming
      // event objects instead of building new ones.
      var output = new List<Attribute>(InParentOutputs);
      output.AddRange(OutputColumns);
      output.Add(new Attribute(AALogic.ModelVersionProperty, Types.String));

      return output;
    }

    /// <summary>
    /// Two clients are built: the invocation client points at the runtime URL that serves
    /// predictions, and the MLflow client at the tracking API used for versions and schemas.
    /// Initialization runs synchronously, so a blank model, a schema change or a parent-output
    /// mismatch makes Create throw.
    /// </summary>
    public void Create(Configuration configuration)
    {
      var config = new Config(configuration, this);
      var stage = config.GetStage();
      var (modelName, runid) = config.GetModelInfo();
      Logic = new AALogic(this, config.GetInvocationApi(config.GetRuntimeUrl()), config.GetApi(config.GetApiUrl()), runid, config.GetVersionPollInterval());
      // Subscribed before InitializeAsync so that the background loop started there can already
      // report errors.
      Logic.OnLogicError += Logic_OnLogicError;
      Logic.InitializeAsync(stage, modelName).GetAwaiter().GetResult();
    }

    /// <summary>
    /// Forwards failures from the background version loops as agent errors; the detail is the inner
    /// exception's text, because the outer exception only names the loop.
    /// </summary>
    private void Logic_OnLogicError(object sender, Exception e)
    {
      OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.Now, "Logic Version Poll", e.Message, e.InnerException?.ToString(), null));
    }

    /// <summary>
    /// Nothing to start here; the background loop is already running once InitializeAsync has
    /// returned during Create.
    /// </summary>
    public void Start()
    {
      
    }

    /// <summary>
    /// Unsubscribing first means errors raised while the loops wind down are not published;
    /// cancelling and awaiting happen inside DestroyAsync.
    /// </summary>
    public void Destroy()
    {
      if (Logic != null) Logic.OnLogicError -= Logic_OnLogicError;
      Logic?.DestroyAsync().GetAwaiter().GetResult();
    }

    /// <summary>
    /// Each entry in events needs a mapped counterpart at the same index in mappedEvents.
    /// Predictions are written into the objects of events itself, and that same array is what gets
    /// published.
    /// </summary>
    public void Receive(string endpointName, JArray events, JArray mappedEvents)
    {
      try
      {
        Logic.ReceiveAllAsync(events, mappedEvents).GetAwaiter().GetResult();
        OnPublish?.Invoke(this, new OnPublishArgs(events, "Output"));
      }
      catch (Exception e)
      {
        // On any failure nothing reaches Output; the original events are attached to the error for
        // the host.
        OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.Now, nameof(Receive), e.Message, e.ToString(), events));
      }
    }

    public void Receive(string endpointName, JArray events)
    {
      throw new NotSupportedException();
    }
    public string[] Validate(IDictionary<string, string> parameters)
    {
      var config = new Config(parameters, this);
      return config.Validate();
    }


    /// <summary>
    /// Converts a prediction token to the CLR value for a schema type via JToken.Value&lt;T&gt;;
    /// String and any unlisted type fall back to the string form, e.g. a prediction of 1 in a
    /// Number column becomes the double 1.0.
    /// </summary>
    public static object GetJValue(JToken value, Types type)
    {
      switch (type)
      {
        case Types.Boolean:
          return value.Value<bool>();
        case Types.Integer:
          return value.Value<int>();
        case Types.LongInt:
          return value.Value<long>();
        case Types.Number:
          return value.Value<double>();
        case Types.TimeStamp:
          return value.Value<DateTime>();
        case Types.String:
        default:
          return value.Value<string>();
      }
    }

    /// <summary>
    /// Typed view over the agent parameters, built either from a running Configuration or from the
    /// raw dictionary the host passes in design-time calls.
    /// </summary>
    internal class Config
    {
      private readonly Configuration Configuration;
      private readonly MLFlowActionAgent Parent;

      /// <summary>
      /// Whether or not to use Romete Variables
      /// </summary>
      public bool UseVariables
      {
        get
        {
          // Absent or unparsable values count as true, so remote variables are the default source
          // for both URLs.
          return Boolean.TryParse(Configuration["UseVariables"], out var val) ? val : true;
        }
      }

      /// <summary>
      /// Variable with MLFlow Api url
      /// </summary>
      private string ApiUrlVar => Parent.GetVariableValue(Configuration["ApiUrlVar"]);

      /// <summary>
      /// MLFlow Api Url
      /// </summary>
      private string ApiUrl => Configuration["ApiUrl"];

      /// <summary>
      /// Target Model Stage to deploy
      /// </summary>
      private string Stage => Configuration["Stage"];

      /// <summary>
      /// Target Model Info (name and runid to serve)
      /// </summary>
      private string Model => Configuration["Model"];

      /// <summary>
      /// MLFow Api url to serve model from
      /// </summary>
      private string RuntimeUrl => Configuration["RuntimeUrl"];

      /// <summary>
      /// Variable with MLFlow Runtime url to serve model from
      /// </summary>
      private string RuntimeUrlVar => Parent.GetVariableValue(Configuration["RuntimeUrlVar"]);

      /// <summary>
      /// Interval (in seconds) to check for new updates on deploy model.
      /// 
      /// Defaults to 1 hour if not set or not a positive number
      /// </summary>
      private int VersionPollInterval
      {
        get
        {
          return int.TryParse(Configuration["VersionPollInterval"], out var val) && val > 0 ? val : 3600;
        }
      }

      public Config(Configuration Configuration, MLFlowActionAgent Parent)
      {
        this.Configuration = Configuration;
        this.Parent = Parent;
      }
      /// <summary>
      /// Wraps the raw parameter dictionary in a Configuration so both constructors share one
      /// lookup path.
      /// </summary>
      public Config(IDictionary<string, string> parameters, MLFlowActionAgent Parent) : this(new Configuration
      {
        Parameters = parameters
      }, Parent)
      {
        
      }


      /// <summary>
      /// Populates the model selection dropdown by querying the MLFlow Api
      /// </summary>
      /// <param name="template"></param>
      /// <returns></returns>
      public async Task<string> GetConfigurationTemplate(string template) 
      {
        // The template is parsed, filled from the current parameters and the URL boxes switched
        // before any network call, so a blank URL or a failed API call still returns a usable
        // form.
        var settings = Settings.Parse(template);
        new Populator(Configuration.Parameters, true).Populate(settings);
        SetInputs(UseVariables, settings);

        var apiUrl = GetApiUrl();
        // Cannot populate any of it if the API isnt defined here
        if (string.IsNullOrWhiteSpace(apiUrl)) return settings.ToString();

        // Try to fetch Data
        try
        {
          var api = GetApi(apiUrl);

          // The stage dropdown is marked required only while it is empty.
          var stageDd = settings.Find<DropDown>(nameof(Stage));
          var selectedStage = stageDd.Value;
          stageDd.Required = string.IsNullOrWhiteSpace(selectedStage);

          // Model dropdown values are JSON such as {"name":"Churn","runId":"abc"}; the runId of
          // the saved choice is used below to spot it among the registry's versions.
          var modelInfoDd = settings.Find<DropDown>(nameof(Model));
          var existingModelInfo = modelInfoDd.Value;

          JObject modelInfo = null;
          string existingRunId = null;
          if (!string.IsNullOrWhiteSpace(existingModelInfo))
          {
            modelInfo = JObject.Parse(existingModelInfo);
            existingRunId = modelInfo["runId"].Value<string>();
          }

          // Options are rebuilt from scratch each time the template is requested.
          modelInfoDd.Options = new List<Option>();


          var models = await api.SearchRegisteredModelsAsync();
          string nextExistingVersion = null;
          modelInfoDd.HelpText = string.Empty;

          // Per registered model, only the latest versions the registry returns are looked at;
          // archived ones are skipped, and only versions with Ready status become options.
          foreach (var model in models.RegisteredModels)
          {
            string latestRun = null;
            long lastUpdated = 0;

            bool foundExistingRun = false;

            if (model.LatestVersions == null) continue;
            foreach(var v in model.LatestVersions)
            {
              if (v.CurrentStage == "Archived")
              {
                continue;
              }

              // Recorded even for versions that are not Ready, so a saved run that is no longer
              // offered still triggers the replacement step below.
              if (!foundExistingRun && v.RunId == existingRunId) foundExistingRun = true;

              if (v.Status == ModelVersionStatus.Ready)
              {
                // Specific model selected, add all versions
                if (selectedStage == "SpecificVersion")
                {
                  // In SpecificVersion mode the label includes the stage, because versions from
                  // every non-archived stage are listed together.
                  var obj = new JObject();
                  obj["name"] = model.Name;
                  obj["runId"] = v.RunId;
                  var modelValue = JsonConvert.SerializeObject(obj);

                  modelInfoDd.Options.Add(new Option
                  {
                    DisplayMemeber = model.Name + " V" + v.Version + " (" + v.CurrentStage + ")",
                    ValueMemeber = modelValue
                  });
                }
                // Check if this version is the one we are looking for
                else if (v.CurrentStage == selectedStage)
                {
                  var obj = new JObject();
                  obj["name"] = model.Name;
                  obj["runId"] = v.RunId;
                  var modelValue = JsonConvert.SerializeObject(obj);
                  modelInfoDd.Options.Add(new Option
                  {
                    DisplayMemeber = model.Name + " V" + v.Version,
                    ValueMemeber = modelValue
                  });

                  // Among this model's versions in the selected stage, the most recently updated
                  // one becomes the replacement candidate, e.g. timestamps 100 and 250 leave the
                  // 250 version in latestRun.
                  if (v.LastUpdatedTimestamp > lastUpdated)
                  {
                    lastUpdated = v.LastUpdatedTimestamp;
                    latestRun = modelValue;
                  }
                }
              }
            }

            // If we found that this model has the existingModelInfo AND is not in the options ust created
            // This model has either been archived, had its latest version change or the version has been deleted

            // To account for this we assert that the next ExistingVersion for this model is the latest run
            // we detected with the stage, or from A specific version if chosento archive the next model version
            if (foundExistingRun && !modelInfoDd.Options.Any(o => o.ValueMemeber == existingModelInfo))
            {
              // Options are matched by exact JSON string. When the saved run is no longer offered,
              // the newest version in the stage replaces it, and a later model in the loop can
              // overwrite this value.
              nextExistingVersion = latestRun;

              // Update helptext if there was no associated "latest run"
              if (nextExistingVersion == null)
              {
                if(Stage != "SpecificVersion")
                  modelInfoDd.HelpText = "No " + selectedStage + " model version found";
                else
                  modelInfoDd.HelpText = "No model version found";
              }
            }

            latestRun = null;

          }

          // With a saved choice but no options at all, the saved value is kept as the only option
          // so the form does not lose it; otherwise options are sorted by label and the selection
          // moves to the replacement when one was found.
          if (modelInfo != null)
          {
            if (!modelInfoDd.Options.Any())
            {
              modelInfoDd.Options.Add(new Option
              {
                DisplayMemeber = modelInfo["name"].Value<string>(),
                ValueMemeber = existingModelInfo
              });
            }
            else
            {
              modelInfoDd.Options = modelInfoDd.Options.OrderBy(m => m.DisplayMemeber).ToList();
              modelInfoDd.Value = nextExistingVersion ?? existingModelInfo;
            }
          }
        }
        catch (Exception)
        {
          // Any registry or parsing failure returns the form as filled so far instead of failing
          // the host's request.
          return settings.ToString();
        }

        return settings.ToString();
      }


      /// <summary>
      /// Resolves through the variable when UseVariables is set, so the result can be blank;
      /// callers check for that before building a client.
      /// </summary>
      public string GetApiUrl()
      {
        return UseVariables ? ApiUrlVar : ApiUrl;
      }

      /// <summary>
      /// new Uri throws on a blank or malformed URL, which Validate turns into its
      /// not-a-valid-server error.
      /// </summary>
      public MLFlowApi GetApi(string url)
      {
        return new MLFlowApi(new Uri(url));
      }

      public string GetRuntimeUrl()
      {
        return UseVariables ? RuntimeUrlVar : RuntimeUrl;
      }

      public int GetVersionPollInterval()
      {
        return VersionPollInterval;
      }

      public InvocationAPI GetInvocationApi(string url)
      {
        return new InvocationAPI(new Uri(url));
      }


      public string GetStage()
      {
        return Stage;
      }


      /// <summary>
      /// Parses the Model parameter JSON; a blank parameter yields (null, null), which
      /// InitializeAsync rejects as no model selected.
      /// </summary>
      public (string modelName, string runid) GetModelInfo()
      {
        if (string.IsNullOrWhiteSpace(Model)) return (null, null);
        var obj = JObject.Parse(Model);
        return (obj["name"].Value<string>(), obj["runId"].Value<string>());
      }


      /// <summary>
      /// Validates the current Agent Config with respect to UseVariables and the MLFlow Api Endpoint
      /// <para>
      /// Ensures that:
      /// <br/> 1. The assigned Api urls are not null or empty strings
      /// <br/> 2. The Api urls represent actual endpoints
      /// <br/> 3. The provided endpoints is a valid MLFlow server instance
      /// <para/>
      /// Ensures that:
      /// <br/> 1. The selected Model is not blank
      /// <br/> 2. The model exists on the selected MLFlow Server
      /// <br/> 3. AAs input/output schema is compatable with the target model Schema
      /// </para>
      /// </para>
      /// </summary>
      /// <returns></returns>
      public string[] Validate()
      {
        // Errors accumulate in order, and AddError numbers each one, e.g. two blank URLs become
        // Error 1 and Error 2.
        var errors = new List<string>();
        MLFlowApi api = null;
        // Validate Api Endpoint
        string apiUrl;
        if (UseVariables)
        {
          apiUrl = ApiUrlVar;
          if (string.IsNullOrWhiteSpace(apiUrl)) AddError("Api Url Variable must be assigned and must not be a blank value.");
          if (string.IsNullOrWhiteSpace(RuntimeUrlVar)) AddError("Runtime Url Variable must be assigned and must not be a blank value.");
        }
        else
        {
          apiUrl = ApiUrl;
          if (string.IsNullOrWhiteSpace(apiUrl)) AddError("Api Url must not be blank.");
          if (string.IsNullOrWhiteSpace(RuntimeUrl)) AddError("Runtime Url must not be blank.");
        }

        // Stops before any network call while a URL is blank.
        if (errors.Count > 0) return errors.ToArray();

        try
        {
          // Searching registered models doubles as a reachability check; any exception here,
          // including from a malformed URL, becomes a single error.
          api = GetApi(apiUrl);
          api.SearchRegisteredModelsAsync().GetAwaiter().GetResult();
        }
        catch (Exception)
        {
          AddError("API Url is not a valid MLFlow server.");
          return errors.ToArray();
        }


        if (string.IsNullOrWhiteSpace(Model))
        {
          AddError("Model must be selected.");
          return errors.ToArray();
        }


        if (api == null) return errors.ToArray();

        // Model checks run only after the server has answered; a failed AssertModel skips the
        // schema comparison.
        var model = GetModelInfo();
        if (!AssertModel(model)) return errors.ToArray();
        if (!AssertIO(model)) return errors.ToArray();

        return errors.ToArray();

        // Methods
        bool AssertModel((string modelName, string runid) model)
        {
          // When no model matches the name, the existence error is added, and the empty version
          // list then also adds the not-found-in-stage error.
          var modelResult = api.SearchRegisteredModelsAsync(model.modelName).GetAwaiter().GetResult();
          if (modelResult.RegisteredModels == null || !modelResult.RegisteredModels.Any()) AddError("Model " + model.modelName + " does not exist.");

          var modelVersions = modelResult.RegisteredModels?.Where(m => m.LatestVersions != null).SelectMany(m => m.LatestVersions) ?? Enumerable.Empty<ModelVersion>();

          foreach (var version in modelVersions)
          {
            if (version == null || string.IsNullOrEmpty(version.RunId)) continue;
            if (version.CurrentStage == "Archived")
            {
              continue;
            }
            
            // Accepts any non-archived version in the configured stage, or the configured run
            // itself when the stage is SpecificVersion.
            if ((version.RunId == model.runid && (Stage == "SpecificVersion" || Stage == version.CurrentStage)) || Stage == version.CurrentStage) return true;
          }

          string message = "Unable to find a model version";
          if (Stage != "SpecificVersion") message += " in stage " + Stage;
          AddError(message + ".");
          return false;
        }


        // Parent outputs are compared with the run's input schema by position: the count first,
        // then the types up to the shorter list, stopping at the first mismatch; e.g. parent types
        // [Number, String] against model [Number, Number] reports the parent's second attribute.
        bool AssertIO((string modelName, string runid) model)
        {
          // Map Output to Input Parameters
          var inParentOutputs = Parent.GetParentOutputs();
          var runResult = api.GetRunAsync(model.runid).GetAwaiter().GetResult();

          JArray inputSchema = runResult.Run.GetInputSchema();
          var InputColumns = MLFlowHelper.ReadSchema(inputSchema);

          if (!(inParentOutputs.Count() == InputColumns.Count()))
          {
            AddError($"Model has a different number of inputs");
          }

          var InputParameters = inParentOutputs.ToList();
          for (var ic = 0; ic < InputColumns.Count() && ic < InputParameters.Count; ic++)
          {
            if (!(InputColumns[ic].Type == InputParameters[ic].Type))
            {
              AddError(string.Format("Model does not have input {0} ({1})", InputParameters[ic].Name, InputParameters[ic].Type));
              break;
            }
          }


          // Model outputs and the ModelVersion property are added to each event, so an incoming
          // attribute with one of those names would collide with JObject.Add in ReceiveAllAsync.
          var outSchema = MLFlowHelper.ReadSchema(runResult.Run.GetOutputSchema());

          foreach (var input in inParentOutputs)
          {
            if (outSchema.Any(o => o.Name == input.Name))
            {
              AddError("Model Output overrides an input - \"" + input.Name + "\"");
            }

            if (input.Name == AALogic.ModelVersionProperty) AddError("An input is overridden by the model version output - \"" + input.Name + "\"");
          }

          return true;
        }

        // Prefixes each message with its 1-based position in the list.
        void AddError(string message)
        {
          errors.Add($"Error {errors.Count + 1}: {message}");
        }
      }


      /// <summary>
      /// Exactly one pair of URL inputs is shown and required: the literal text boxes when
      /// variables are off, the variable boxes when they are on.
      /// </summary>
      private void SetInputs(bool useVariables, Settings settings)
      {
        var apiBox = settings.Find<TextBox>(nameof(ApiUrl));
        var runtimeUrlBox = settings.Find<TextBox>(nameof(RuntimeUrl));
        var apiVarBox = settings.Find<VariableBox>(nameof(ApiUrlVar));
        var runtimeVarBox = settings.Find<VariableBox>(nameof(RuntimeUrlVar));

        apiBox.Visible = runtimeUrlBox.Visible = apiBox.Required = runtimeUrlBox.Required = !useVariables;
        apiVarBox.Visible = runtimeVarBox.Visible = apiVarBox.Required = runtimeVarBox.Required = useVariables;

        apiVarBox.HelpText = string.Empty;
        // Warns when the chosen API variable is assigned but resolves to a blank value.
        if (!string.IsNullOrWhiteSpace(apiVarBox.Value) && string.IsNullOrWhiteSpace(Parent.GetVariableValue(apiVarBox.Value))) apiVarBox.HelpText = "Variable is assigned but blank.";
      }
    }




    /// <summary>
    /// Runtime state for one agent instance: the two clients, the configured run, the stage and
    /// model name, the schema columns and the version label stamped on events. InitializeAsync must
    /// run before ReceiveAllAsync, because it fills the columns that shape every request.
    /// </summary>
    internal class AALogic
    {
      private readonly MLFlowActionAgent Parent;

      /// <summary>
      /// Name of the property added to every output event and of the extra output attribute;
      /// Validate reports inputs that use this name.
      /// </summary>
      public const string ModelVersionProperty = "ModelVersion";

      private readonly InvocationAPI Api;
      private readonly MLFlowApi ModelApi;

      private readonly string RunId;

      private string Stage;
      private string ModelName;

      private readonly int VersionPollInterval;

      private readonly CancellationTokenSource cts;

      public event EventHandler<Exception> OnLogicError;

      /// <summary>
      /// Set in InitializeAsync and, in stage-tracking mode, refreshed by VersionPollAsync while
      /// events arrive, so each event carries the version known at that moment.
      /// </summary>
      private string ModelVersion;

      /// <summary>
      /// Name and type pairs in schema order, empty until InitializeAsync replaces them; their
      /// order sets the request's column order and how predictions are read back.
      /// </summary>
      private (string, Types)[] InputColumns;
      private (string, Types)[] OutputColumns;

      /// <summary>
      /// Only one of these two is started, depending on whether the stage is SpecificVersion.
      /// </summary>
      private Task VersionPollTask;
      private Task VersionCheckTask;

      public AALogic(MLFlowActionAgent Parent, InvocationAPI Api, MLFlowApi modelApi, string runId, int versionPollInterval)
      {
        this.Parent = Parent;
        this.Api = Api;
        this.ModelApi = modelApi;
        this.RunId = runId;
        this.VersionPollInterval = versionPollInterval;

        // One token source is shared by whichever loop gets started and is cancelled only by
        // DestroyAsync.
        cts = new CancellationTokenSource();

        InputColumns = new (string, Types)[0];
        OutputColumns = new (string, Types)[0];
      }

      /// <summary>
      /// Cancels the loop's delay, then awaits the stored tasks and ignores any exception raised
      /// while doing so.
      /// </summary>
      public async Task DestroyAsync()
      {
        cts.Cancel();
        try
        {
          if (VersionPollTask != null)
          {
            await VersionPollTask;
          }

          if (VersionCheckTask != null)
          {
            await VersionCheckTask;
          }
        }
        catch (Exception)
        {

        }
      }

      /// <summary>
      /// Fails fast without a model name or run id. The resolved version supplies ModelVersion and
      /// the configured run supplies the schema; when the stage now points at another version, that
      /// version's schema must match by count and type or initialization throws.
      /// </summary>
      public async Task InitializeAsync(string stage, string modelName)
      {
        if (string.IsNullOrEmpty(modelName) || string.IsNullOrEmpty(RunId))
        {
          throw new Exception("No model selected.");
        }

        Stage = stage;
        ModelName = modelName;

        // oldVer is the configured run's version and newVer the one the stage currently resolves
        // to; in SpecificVersion mode both are the same version.
        var (oldVer, newVer) = await FetchVersionInfoAsync(stage, modelName);
        ModelVersion = newVer.Version;

        var versionRun = await ModelApi.GetRunAsync(RunId);

        var modelRun = versionRun.Run;

        JArray inputSchema = modelRun.GetInputSchema();
        var inputcolumns = MLFlowHelper.ReadSchema(inputSchema);

        JArray outputSchema = modelRun.GetOutputSchema();
        var outputColumns = MLFlowHelper.ReadSchema(outputSchema);

        if (oldVer != newVer)
        {
          async Task<bool> CheckModelChanges()
          {
            // Columns are compared only by position and type, so renamed columns with matching
            // types pass and their new names replace the old ones.
            var _run = await ModelApi.GetRunAsync(newVer.RunId);
            var newRun = _run.Run;

            JArray newInputSchema = newRun.GetInputSchema();
            var newInputcolumns = MLFlowHelper.ReadSchema(newInputSchema);

            JArray newOutputSchema = newRun.GetOutputSchema();
            var newOutputColumns = MLFlowHelper.ReadSchema(newOutputSchema);



            // Check if input/output schemas are the same
            if (!(inputcolumns.Count == newInputcolumns.Count)) throw new Exception($"New published model has a different number of inputs.");
            for (int i = 0; i < inputcolumns.Count(); i++)
            {
              if (!(inputcolumns[i].Type == newInputcolumns[i].Type))
              {
                throw new Exception(string.Format("New published model does not have the input {0} ({1}).", inputcolumns[i].Name, inputcolumns[i].Type));
              }
            }

            if (!(outputColumns.Count == newOutputColumns.Count)) throw new Exception($"New published model has a different number of outputs.");
            for (int i = 0; i < outputColumns.Count(); i++)
            {
              if (!(outputColumns[i].Type == newOutputColumns[i].Type))
              {
                throw new Exception(string.Format("New published model does not have the output {0} ({1}).", outputColumns[i].Name, outputColumns[i].Type));
              }
            }

            // Adopting the newer schema means request column names and output property names
            // follow the version the stage now points at.
            inputcolumns = newInputcolumns;
            outputColumns = newOutputColumns;
            return true;
          }

          await CheckModelChanges();
        }



        // Validate Parent Outputs from stored schema
        bool ValidateColumns()
        {
          // Reads the InputColumns field, not the local list, so it only works after the
          // assignment below; a count or positional type mismatch with the parent outputs throws
          // and aborts Create.
          IEnumerable<Attribute> InParentOutputs = Parent.GetParentOutputs();

          if (!(InParentOutputs.Count() == InputColumns.Length))
          {
            throw new Exception($"Model has a different number of inputs");
          }

          var InputParameters = InParentOutputs.ToList();
          for (var ic = 0; ic < InputColumns.Length; ic++)
          {
            if (!(InputColumns[ic].Item2 == InputParameters[ic].Type))
            {
              throw new Exception(string.Format("Model does not have input {0} ({1})", InputParameters[ic].Name, InputParameters[ic].Type));
            }
          }

          return true;
        }

        // The fields are set before ValidateColumns runs, because that check reads them.
        InputColumns = inputcolumns.Select(a => (a.Name, a.Type)).ToArray();
        OutputColumns = outputColumns.Select(a => (a.Name, a.Type)).ToArray();

        ValidateColumns();


        // Stage-tracking mode polls for version changes, while SpecificVersion mode only checks
        // that the configured run is still available.
        if(stage != "SpecificVersion") VersionPollTask = Task.Factory.StartNew(VersionPollAsync, TaskCreationOptions.LongRunning);
        else VersionCheckTask = Task.Factory.StartNew(VersionCheckAsync, TaskCreationOptions.LongRunning);
      }
      
      /// <summary>
      /// Each pass waits VersionPollInterval seconds (3600 means one hour), then resolves the stage
      /// again; a failed lookup is reported and the loop goes on, while cancellation during the
      /// wait ends it.
      /// </summary>
      private async Task VersionPollAsync()
      {
        try
        {
          while (!cts.IsCancellationRequested)
          {
            try
            {
              await Task.Delay(new TimeSpan(0, 0, VersionPollInterval), cts.Token);
            }
            catch (TaskCanceledException)
            {
              break;
            }
            
            try {
              // The first element is ignored; only the version the stage resolves to now matters.
              var (_, newVer) = await FetchVersionInfoAsync(Stage, ModelName);

              // Versions updated if this is not set before (Does not compare to stored model version in case of a rollback)
              if (newVer.Version != ModelVersion)
              {
                // Only the version label is updated; RunId and the schema columns keep their
                // initialized values.
                ModelVersion = newVer.Version;
              }
            }
            catch (Exception ex)
            {
              OnLogicError?.Invoke(this, new Exception("Unable to fetch Version", ex));
            }
          }
        }
        catch (Exception ex)
        {
          OnLogicError?.Invoke(this, new Exception("Version Poll Task failed", ex));
        }
      }

      /// <summary>
      /// Same wait and cancellation pattern as VersionPollAsync, but each pass only confirms that
      /// the model still has a matching version and reports through OnLogicError when it does not.
      /// </summary>
      private async Task VersionCheckAsync()
      {
        try
        {
          while (!cts.IsCancellationRequested)
          {
            try
            {
              await Task.Delay(new TimeSpan(0, 0, VersionPollInterval), cts.Token);
            }
            catch (TaskCanceledException)
            {
              break;
            }

            try
            {
              await IsModelValid();
            }
            catch (Exception ex)
            {
              OnLogicError?.Invoke(this, new Exception("Unable to find Version", ex));
            }
          }
        }
        catch (Exception ex)
        {
          OnLogicError?.Invoke(this, new Exception("Version Check Task failed", ex));
        }
      }


      /// <summary>
      /// Fetches the posiiton of the old stage, and new stage for the current model
      /// </summary>
      /// <param name="stage"></param>
      /// <param name="modelName"></param>
      /// <returns></returns>
      private async Task<(ModelVersion oldModelVersion, ModelVersion newModelVersion)> FetchVersionInfoAsync(string stage, string modelName)
      {
        // Walks the model's latest non-archived versions in registry order. The first version in
        // the configured stage becomes newVer and the configured run becomes oldVer, and whichever
        // is seen second ends the search, e.g. a Production version on run r2 followed by run r1
        // gives (r1's version, r2's version).
        var models = await ModelApi.SearchRegisteredModelsAsync(modelName);
        if (models.RegisteredModels == null || !models.RegisteredModels.Any()) throw new Exception("Unable to find the model - Model " + modelName + " does not exist.");

        var modelVersions = models.RegisteredModels.Where(m => m.LatestVersions != null).SelectMany(m => m.LatestVersions);

        ModelVersion oldVer = null;
        ModelVersion newVer = null;


        foreach (var version in modelVersions)
        {
          if (version == null || string.IsNullOrEmpty(version.RunId)) continue;
          if (version.CurrentStage == "Archived")
          {
            continue;
          }
          
          // A version in the configured stage becomes the new candidate, but it is only returned
          // at once if the configured run has already been seen.
          if (version.CurrentStage == stage)
          {
            if (oldVer != null) return (oldVer, version);
            else
            {
              newVer = version;
            }
          }

          if (version.RunId == RunId)
          {
            // When the configured run is itself in the stage, the check above has just set newVer
            // to it, so both returned elements are that one version.
            if (stage == "SpecificVersion") return (version, version);
            else if (newVer != null) return (version, newVer);
            else oldVer = version;
          }
        }

        
        if (oldVer != null && oldVer.CurrentStage == stage) return (oldVer, oldVer);

        // Falls through when the configured run was not among the non-archived latest versions or
        // the stage had no version; either way the lookup throws.
        string message = "Unable to find a model version";
        if (Stage != "SpecificVersion") message += " in stage " + Stage;
        throw new Exception(message + ".");
      }


      /// <summary>
      /// Returns true or throws, so VersionCheckAsync only needs the exception path to report a
      /// problem.
      /// </summary>
      private async Task<bool> IsModelValid()
      {
        if (string.IsNullOrEmpty(ModelName) || string.IsNullOrEmpty(RunId))
        {
          throw new Exception("No model selected.");
        }

        var models = await ModelApi.SearchRegisteredModelsAsync(ModelName);
        if (models.RegisteredModels == null || !models.RegisteredModels.Any()) throw new Exception("Model " + ModelName + " does not exist.");

        var modelVersions = models.RegisteredModels.Where(m => m.LatestVersions != null).SelectMany(m => m.LatestVersions);


        foreach (var version in modelVersions)
        {
          if (version == null || string.IsNullOrEmpty(version.RunId)) continue;
          if (version.CurrentStage == "Archived")
          {
            continue;
          }
          
          // Same acceptance rule as the model check in Validate.
          if ((version.RunId == RunId && (Stage == "SpecificVersion" || Stage == version.CurrentStage)) || Stage == version.CurrentStage) return true;
        }

        string message = "Unable to find a model version";
        if (Stage != "SpecificVersion") message += " in stage " + Stage;
        throw new Exception(message + ".");
      }


      /// <summary>
      /// Builds one row per event from the mapped object's values in InputColumns order, e.g.
      /// inputs [a, b] and two events give [[a1, b1], [a2, b2]], and sends all rows in one
      /// invocation; predictions[i] belongs to event i.
      /// </summary>
      public async Task ReceiveAllAsync(JArray original, JArray mapped)
      {
        var data = new List<object[]>();

        for (var i = 0; i < original.Count; i++)
        {
          // mapped must hold at least as many entries as original, matched index for index.
          var mappedObj = (JObject)mapped[i];
          var internalData = new object[InputColumns.Length];

          for (var ic = 0; ic < InputColumns.Length; ic++)
          {
            // Inputs are read by name, and each value keeps the CLR type it was parsed as from
            // JSON.
            internalData[ic] = mappedObj[InputColumns[ic].Item1].Value<object>();
          }
          data.Add(internalData);
        }

        var result = await Api.InvokeModelAsync(InputColumns.Select(ic => ic.Item1), data);
        var predictions = (JArray)result["predictions"];


        // With a single output column each prediction is read as a scalar; with several,
        // predictions[i] is indexed by output column position.
        if (OutputColumns.Length == 1)
        {
          for (var i = 0; i < original.Count; i++)
          {
            var obj = (JObject)original[i];
            // Properties are added to the original event objects, which Receive publishes
            // afterwards.
            obj.Add(new JProperty(ModelVersionProperty, ModelVersion));
            obj.Add(new JProperty(OutputColumns[0].Item1, MLFlowActionAgent.GetJValue(predictions[i], OutputColumns[0].Item2)));
          }

          return;
        }

        for (var i = 0; i < original.Count; i++)
        {
          var obj = (JObject)original[i];
          obj.Add(new JProperty(ModelVersionProperty, ModelVersion));
          var objResults = predictions[i];
          for (var oc = 0; oc < OutputColumns.Length; oc++)
          {
            obj.Add(new JProperty(OutputColumns[oc].Item1, MLFlowActionAgent.GetJValue(objResults[oc], OutputColumns[oc].Item2)));
          }
        }
      }

      /// <summary>
      /// Single-event variant with one row; with several outputs it reads predictions as one array
      /// per output column and takes element 0 of each.
      /// </summary>
      public async Task RecieveAsync(JObject obj, JObject mappedObj)
      {
        var internalData = new object[InputColumns.Length];
        for (var i = 0; i < InputColumns.Length; i++)
        {
          internalData[i] = mappedObj[InputColumns[i].Item1].Value<object>();
        }
        var data = new List<object[]>() { internalData };


        var resultObj = await Api.InvokeModelAsync(InputColumns.Select(ic => ic.Item1), data);
        var predictions = (JArray)resultObj["predictions"];

        obj.Add(new JProperty(ModelVersionProperty, ModelVersion));
        if (OutputColumns.Length == 1)
        {
          obj.Add(new JProperty(OutputColumns[0].Item1, MLFlowActionAgent.GetJValue(predictions[0], OutputColumns[0].Item2)));
        }
        else
        {
          for (var i = 0; i < OutputColumns.Length; i++)
          {
            obj.Add(new JProperty(OutputColumns[i].Item1, MLFlowActionAgent.GetJValue(((JArray)predictions[i])[0], OutputColumns[i].Item2)));
          }
        }
      }
    }
  }
}
