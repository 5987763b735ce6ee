/*
 * Sends each incoming event's document to Azure AI Document Intelligence and publishes the
 * extracted fields, paragraphs or tables merged with the original event. The host calls Create
 * first to build the analysis client from configuration, then Start, then Receive for each batch
 * of events, and Destroy at the end. Designer-time methods (GetConfigurationTemplate,
 * GetOutputAttributes, Validate) work from designer parameters instead and build their own
 * administration clients to list models or read a model's field schema. Endpoint and key come
 * either from plain settings or from named variables, and the host resolves variables and decrypts
 * values through events.
 */
using Azure;
using Azure.AI.DocumentIntelligence;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using Attribute = XMIoT.Framework.Attribute;

namespace RalvaVik.AzureAIDI
{
/// <summary>
/// Agent for Action Logic, A class control to send data to streaming platform.
/// </summary>
public class ActionAgent : IAgent, IReceivingAgent, IPublishesError, IUsesVariable
{
    private const string InputEndpoint = "Input";
    /// <summary>
    /// Created in Start and cancelled in Destroy, so Start must run before Destroy.
    /// </summary>
    private CancellationTokenSource cancellationTokenSource;
    /// <summary>
    /// Cache for the upstream schema; filled on first use by ParentOutputs and reused afterwards.
    /// </summary>
    private List<Attribute> parentOutputs;
    private CancellationToken token;
    /// <summary>
    /// Replaced by Validate and GetOutputAttributes with a Configuration wrapping designer
    /// parameters, so the computed properties below read whichever configuration was set last.
    /// </summary>
    private Configuration _config;
    /// <summary>
    /// Built only in Create; while it stays null, Receive ignores incoming events.
    /// </summary>
    private DocumentIntelligenceClient _client;

    public long UniqueId { get; set; }

    public event EventHandler<OnPublishArgs> OnPublish;
    public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
    public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
    public event EventHandler<OnErrorArgs> OnPublishError;
    public event EventHandler<OnVariableRequestArgs> OnVariableRequest;

    /// <summary>
    /// A missing or unparsable UseVariable value counts as false, so the plain EndPoint and APIKey
    /// settings are used.
    /// </summary>
    private bool useVariables => bool.TryParse(_config["UseVariable"], out var use) && use;
    private string endpointUri => useVariables ? GetVariableValue(_config["vEndPoint"]) : _config["EndPoint"];
    /// <summary>
    /// Either way the key passes through decrypt, because the variable path asks GetVariableValue
    /// to decrypt the resolved value.
    /// </summary>
    private string apiKey => useVariables ? GetVariableValue(_config["vAPIKey"], true) : decrypt(_config["APIKey"]);
    /// <summary>
    /// When no FileType is set, incoming file values are treated as base64 content rather than
    /// URLs.
    /// </summary>
    private string fileContentType => _config["FileType"] ?? "Base64Binary";
    private string fileConfig => _config["File"];
    private string modelId => _config["ModelId"];
    /// <summary>
    /// Asks the host, through OnVariableRequest, for the value of the named variable, then
    /// optionally runs that value through decrypt.
    /// </summary>
    public string GetVariableValue(string variableName, bool isEncrypted = false)
    {
        var eventArgs = new OnVariableRequestArgs(variableName);
        OnVariableRequest?.Invoke(this, eventArgs);

        if (!isEncrypted) return eventArgs.Value;

        return decrypt(eventArgs.Value);
    }
    /// <summary>
    /// Decryption is done by the host: the value goes out on OnDecryptRequest and the handler's
    /// DecryptedValue is returned.
    /// </summary>
    private string decrypt(string value)
    {
        var decryptRequestArgs = new OnDecryptRequestArgs(value);
        OnDecryptRequest?.Invoke(this, decryptRequestArgs);
        return decryptRequestArgs.DecryptedValue;
    }
    /// <summary>
    /// Requests the attributes feeding the "Input" endpoint from the host once, then returns the
    /// cached list.
    /// </summary>
    private List<Attribute> ParentOutputs
    {
        get
        {
            if (parentOutputs == null)
            {
                var args = new OnRequestParentOutputAttributesArgs(UniqueId, InputEndpoint);
                OnRequestParentOutputAttributes.Invoke(this, args);
                parentOutputs = args.ParentOutputs.ToList();
            }
            return parentOutputs;
        }
    }
    /// <summary>
    /// Create component method is the first method to get called before all others.
    /// It is provided with a configuration object that contains key/value pair of properties from the Configuration tab of the component.
    /// </summary>
    /// <param name="configuration">Configuration object containing configuration key/value pairs.</param>
    public void Create(Configuration configuration)
    {
        // The configuration must be stored first, because apiKey and endpointUri read it and may
        // raise the variable and decrypt events.
        _config = configuration;
        var credential = new AzureKeyCredential(apiKey);
        _client = new DocumentIntelligenceClient(new Uri(endpointUri), credential);
    }

    /// <summary>
    /// Destroy component method is initiated by RalvaVik on component termination.
    /// </summary>
    public void Destroy()
    {
        cancellationTokenSource.Cancel();
    }

    /// <summary>
    /// GetConfigurationTemplate method checks the UseVariable property to determine what SettingUI JSON object to generate.
    /// </summary>
    /// <param name="template">JSON settings UI object from the Component.json file.</param>
    /// <param name="parameters">Current key/value pair of configured properties from the designer.</param>
    /// <returns>Returns a filtered SettingsUI object depending on the properties that have been populated.</returns>
    public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
    {
        // The template is parsed and filled with the current designer values before visibility and
        // options are adjusted.
        var settings = Settings.Parse(template);
        new Populator(parameters, true).Populate(settings);

        var useVariables = settings.Find("UseVariable") as CheckBox;
        var endpoint = settings.Find("EndPoint") as TextBox;
        var apiKey = settings.Find("APIKey") as TextBox;
        var vendpoint = settings.Find("vEndPoint") as VariableBox;
        var vapiKey = settings.Find("vAPIKey") as VariableBox;
        var file = settings.Find("File") as DropDown;
        var model = settings.Find("ModelId") as DropDown;
        // Cleared on each call so that an error message from an earlier model lookup does not
        // linger once the lookup succeeds.
        model.HelpText = "";
        // The chained assignment shows the plain endpoint and key, and marks them required, only
        // when variables are off; the next line does the reverse for the variable boxes.
        apiKey.Visible = apiKey.Required = endpoint.Visible = endpoint.Required = !useVariables.Value;
        vapiKey.Visible = vapiKey.Required = vendpoint.Visible = vendpoint.Required = useVariables.Value;

        string endpointUrl = useVariables.Value ? GetVariableValue(vendpoint.Value) : endpoint.Value;
        // Both branches go through decrypt, so the stored key and the variable's value are both
        // expected to be encrypted.
        string key = decrypt(useVariables.Value ? GetVariableValue(vapiKey.Value) : apiKey.Value);

        try
        {
            // The service is queried only when both endpoint and key are present; otherwise the
            // model list keeps whatever options it already had.
            if (!string.IsNullOrEmpty(endpointUrl) && !string.IsNullOrEmpty(key))
            {
                var _credential = new AzureKeyCredential(key);
                var _doc_admin_client = new DocumentIntelligenceAdministrationClient(new Uri(endpointUrl), _credential);
                // Each option shows "id-description" and stores the bare model id, which is what
                // the ModelId setting later passes to analysis.
                model.Options = _doc_admin_client.GetModels().Select(m => new XMIoT.Framework.Settings.Option()
                {
                    DisplayMemeber = m.ModelId + "-" + m.Description,
                    ValueMemeber = m.ModelId
                }).ToList();
            }
        }
        catch (Exception ex)
        {
            // Any failure while listing models appears as help text on the model drop-down instead
            // of failing the template, with the inner exception's message preferred.
            model.HelpText = ex.InnerException?.Message ?? ex.Message;
        }

        // The File drop-down offers the upstream attribute names, because Receive reads the file
        // content or URL from the input property with that name.
        file.Options = ParentOutputs.Select(o => new XMIoT.Framework.Settings.Option() { DisplayMemeber = o.Name, ValueMemeber = o.Name }).ToList();

        return settings.ToString();
    }

    /// <summary>
    /// GetInputAttributes method returns the input schema for a particular InputEndpoint. This method is called whenever OnInputAttributesChanged is called.
    /// </summary>
    /// <param name="endpoint">Input endpoint name.</param>
    /// <param name="parameters">Current key/value pair of configured properties from the designer.</param>
    /// <returns>Returns a list of attributes that define the streaming data schema.</returns>
    public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
    {
        return new List<Attribute>();
    }

    /// <summary>
    /// GetOutputAttributes method returns the output schema for a particular OutputEndpoint. This method is called whenever OnOutputAttributesChanged is called.
    /// </summary>
    /// <param name="endpoint">Output endpoint name.</param>
    /// <param name="parameters">Current key/value pair of configured properties from the designer.</param>
    /// <returns>Returns a list of attributes that define the streaming data schema.</returns>
    public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
    {
        // Designer parameters become the configuration here so that apiKey, endpointUri and
        // modelId read the values being edited.
        _config = new Configuration() { Parameters = parameters };
        // Output always begins with every upstream attribute, since Receive merges each input
        // event into its output.
        var attributes = ParentOutputs.ToList();
        // Without an API key, endpoint and model, the schema is just the parent's attributes, so the
        // design surface still works before they are filled in.
        if ((!string.IsNullOrEmpty(apiKey)) && !string.IsNullOrEmpty(endpointUri) && !string.IsNullOrEmpty(modelId))
        {
            var credential = new AzureKeyCredential(apiKey);
            var client = new DocumentIntelligenceAdministrationClient(new Uri(endpointUri), credential);
            var model = client.GetModel(modelId);
            if (model.Value.DocTypes.Count > 0)
            {
                // Only the first document type's field schema is used, which matches Receive
                // reading only the first analyzed document.
                var doctype = model.Value.DocTypes.First();
                foreach (var field in doctype.Value.FieldSchema)
                {
                    // A currency field becomes two attributes, for example "Total" as Double and
                    // "TotalCurrency" as String, matching the amount and currency code keys
                    // Receive writes.
                    if(field.Value.Type == DocumentFieldType.Currency)
                    {
                        attributes.Add(new Attribute(field.Key, Types.Double));
                        attributes.Add(new Attribute(field.Key + "Currency", Types.String));
                    } else
                    {
                        attributes.Add(new Attribute(field.Key, GetIoTType(field.Value.Type.ToString())));
                    }
                }
            } else
            {
                // Models without document types produce the paragraph and table output of
                // Receive's no-document branch, both carried as JSON strings.
                attributes.Add(new Attribute("Paragraphs", Types.String));
                attributes.Add(new Attribute("Tables", Types.String));
            }
        }
        return attributes;
    }

    /// <summary>
    /// Recieve method is where you write your code to do your component logic and write the output to the OnPublish event.
    /// </summary>
    /// <param name="endpointName">Current input endpoint name.</param>
    /// <param name="events">Current input event being fired.</param>
    public async void Receive(string endpointName, JArray events)
    {
        if (_client != null)
        {
            foreach (var eventObj in events)
            {
                try
                {
                    // The property named by the File setting holds either base64 document bytes or
                    // a URL, depending on FileType.
                    var url = eventObj[fileConfig].ToString();
                    var analyzeRequest = new AnalyzeDocumentContent();
                    if (fileContentType == "Base64Binary")
                    {
                        analyzeRequest = new AnalyzeDocumentContent()
                        {
                            Base64Source = new System.BinaryData(Convert.FromBase64String(url))
                        };
                    } else
                    {
                        analyzeRequest = new AnalyzeDocumentContent() { UrlSource = new Uri(url) };
                    }
                    // WaitUntil.Completed plus Result blocks until analysis is complete, so each
                    // event is processed in turn.
                    var operation = _client.AnalyzeDocumentAsync(Azure.WaitUntil.Completed, modelId, analyzeRequest).Result;
                    var result = operation.Value;
                    var outputEvents = new JArray();
                    if (result != null)
                    {
                        if (result.Documents.Count > 0)
                        {
                            AnalyzedDocument document = result.Documents.First();
                            JObject jo = new JObject();
                            // Each scalar field's value type is picked by checking currency,
                            // double, long and boolean in that order and falling back to the
                            // field's text content.
                            foreach (var field in document.Fields)
                            {
                                if (field.Value.ValueList.Count == 0)
                                {
                                    if (field.Value.ValueCurrency != null)
                                    {
                                        jo.Add(field.Key + "Currency", field.Value.ValueCurrency.CurrencyCode);
                                        jo.Add(field.Key, field.Value.ValueCurrency.Amount);
                                    } else if (field.Value.ValueDouble != null)
                                    {
                                        jo.Add(field.Key, field.Value.ValueDouble.Value);
                                    } else if (field.Value.ValueLong != null)
                                    {
                                        jo.Add(field.Key, field.Value.ValueLong.Value);
                                    } else if (field.Value.ValueBoolean != null)
                                    {
                                        jo.Add(field.Key, field.Value.ValueBoolean.Value);
                                    } else
                                    {
                                        jo.Add(field.Key, field.Value.Content);
                                    }
                                } else
                                {
                                    // A list field becomes a JSON string holding an array of
                                    // objects, one per item, built from each item's dictionary; a
                                    // currency entry adds an extra "<key>Currency" property beside
                                    // its amount.
                                    var jarr = new JArray();
                                    foreach (var fieldList in field.Value.ValueList)
                                    {
                                        var listItem = new JObject();
                                        foreach (var item in fieldList.ValueDictionary)
                                        {
                                            if(item.Value.ValueCurrency != null)
                                            {
                                                listItem.Add(item.Key + "Currency", item.Value.ValueCurrency.CurrencyCode);
                                                listItem.Add(item.Key, item.Value.ValueCurrency.Amount);
                                            } else
                                            {
                                                listItem.Add(item.Key, item.Value.Content);
                                            }
                                        }
                                        jarr.Add(listItem);
                                    }
                                    jo.Add(field.Key, JsonConvert.SerializeObject(jarr));
                                }
                            } 
                            // The input event's properties are merged into the output, so
                            // downstream components see both; on a name clash a non-null input
                            // value replaces the extracted one.
                            jo.Merge(eventObj);
                            outputEvents.Add(jo);
                        } else
                        {
                            // With no documents, the output carries every paragraph and table,
                            // each serialized as a JSON string.
                            JObject jo = new JObject();
                            JArray paragraphs = new JArray();
                            var i = 0;
                            foreach (var fieldList in result.Paragraphs)
                            {
                                var listItem = new JObject();
                                // Keys number paragraphs from zero, so the third paragraph is
                                // stored under "Paragraph2".
                                listItem.Add($"Paragraph{i++}", fieldList.Content);
                                paragraphs.Add(listItem);
                            }
                            jo.Add("Paragraphs", JsonConvert.SerializeObject(paragraphs));
                            JArray tables = new JArray();
                            i = 0;
                            foreach (var table in result.Tables)
                            {
                                var listItem = new JObject();
                                DataTable dataTable = new DataTable();
                                // Header cells become the DataTable's columns in column order; a
                                // repeated header such as "Amount" twice becomes "Amount" and
                                // "Amount 2".
                                foreach (var cell in table.Cells.Where(c => c.Kind == "columnHeader").OrderBy(c => c.ColumnIndex))
                                {
                                    dataTable.Columns.Add(UniqueColumnName(dataTable, cell.Content));
                                }
                                // Missing columns are padded with generated names; with two header
                                // columns and ColumnCount 4, startcell is 2 and the loop adds
                                // "Cell 3" and "Cell 4".
                                if (dataTable.Columns.Count == 0 || dataTable.Columns.Count < table.ColumnCount) 
                                {
                                    var startcell = dataTable.Columns.Count;
                                    for (var x = 0; x < table.ColumnCount - startcell; x++)
                                    {
                                        dataTable.Columns.Add($"Cell {dataTable.Columns.Count + 1}");
                                    }
                                }
                                // Non-header cells are grouped by row index, and each cell is
                                // placed by its column index, so cells fill their positions even
                                // when some are absent.
                                foreach (var row in table.Cells.Where(c => c.Kind == null || c.Kind != "columnHeader").GroupBy(c => c.RowIndex).OrderBy(g => g.Key))
                                {
                                    var dr = dataTable.NewRow();
                                    foreach (var cell in row.OrderBy(c => c.ColumnIndex))
                                    {
                                        dr[cell.ColumnIndex] = cell.Content;
                                    }
                                    dataTable.Rows.Add(dr);
                                }
                                // A table without a caption is keyed "Table 0", "Table 1" and so
                                // on; the counter advances only for uncaptioned tables.
                                listItem.Add(String.IsNullOrEmpty(table.Caption?.Content) ? $"Table {i++}" : table.Caption.Content, JsonConvert.SerializeObject(dataTable));
                                tables.Add(listItem);
                            }
                            jo.Add("Tables", JsonConvert.SerializeObject(tables));
                            jo.Merge(eventObj);
                            outputEvents.Add(jo);
                        }
                    }
                    // Published even when the result is null, in which case the output array is
                    // empty.
                    OnPublish.Invoke(this, new OnPublishArgs(outputEvents, "Output"));
                }
                catch (Exception e)
                {
                    // A failure on one event publishes an error carrying that event, and the loop
                    // continues with the next event.
                    OnPublishError?.Invoke(this, new OnErrorArgs(UniqueId, DateTime.UtcNow, "ActionAgent", e.Message, e.StackTrace, new JArray() { eventObj }));
                }
            }
        }
    }

    /// <summary>
    /// Start method creates the cancellation token source used by the component.
    /// </summary>
    public void Start()
    {
        cancellationTokenSource = new CancellationTokenSource();
        token = cancellationTokenSource.Token;
    }

    /// <summary>
    /// Validate method adds validation messages to the Validation tab of the component.
    /// </summary>
    /// <param name="parameters">Current key/value pair of configured properties from the designer.</param>
    /// <returns>Returns an arry of validation strings.</returns>
    public string[] Validate(IDictionary<string, string> parameters)
    {
        // Messages are numbered in order; with only the API key and model missing, they read
        // "Error 1 : …" and "Error 2 : …".
        var i = 1;
        List<string> errors = new List<string>();
        // Reading apiKey and endpointUri here may raise the variable and decrypt events against
        // the designer parameters.
        _config = new Configuration() { Parameters = parameters };

        if (string.IsNullOrEmpty(apiKey))
            errors.Add($"Error {i++} : The API Key is empty");
        if (string.IsNullOrEmpty(endpointUri))
            errors.Add($"Error {i++} : The endpoint URL is empty");
        if (string.IsNullOrEmpty(modelId))
            errors.Add($"Error {i++} : The model is empty");
        if (string.IsNullOrEmpty(fileConfig))
            errors.Add($"Error {i++} : The file config is empty");
        return errors.ToArray();
    }

    /// <summary>
    /// Adds " 2", " 3" and so on until the name is unused; a null or empty name is returned
    /// unchanged and DataTable assigns its own default name.
    /// </summary>
    private static string UniqueColumnName(DataTable table, string name)
    {
        var candidate = name;
        for (var n = 2; !string.IsNullOrEmpty(candidate) && table.Columns.Contains(candidate); n++)
            candidate = $"{name} {n}";
        return candidate;
    }

    /// <summary>
    /// Maps a field type name to a framework type; date and time values stay strings, and any name
    /// not listed falls back to String.
    /// </summary>
    private Types GetIoTType(string typeName)
    {
        switch (typeName)
        {
            case "string":
                return Types.String;
            case "date":
                return Types.String;
            case "time":
                return Types.String;
            case "number":
                return Types.Double;
            case "integer":
                return Types.Long;
            case "boolean":
                return Types.Boolean;
            case "currency":
                return Types.Double;
            default:
                return Types.String;
        }
    }
}
}
