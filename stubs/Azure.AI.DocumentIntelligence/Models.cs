// Stands in for the Azure AI Document Intelligence client library (Azure.AI.DocumentIntelligence):
// the request and result models the agents read, built from the service's JSON.
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace Azure.AI.DocumentIntelligence
{
    public class AnalyzeDocumentContent
    {
        public BinaryData Base64Source { get; set; }
        public Uri UrlSource { get; set; }
    }

    /// <summary>
    /// Only documents, paragraphs and tables are read in this stub; the library's AnalyzeResult
    /// also carries the content, pages and other parts of the result, which are absent here.
    /// </summary>
    public class AnalyzeResult
    {
        internal AnalyzeResult(JObject json)
        {
            Documents = List(json["documents"], d => new AnalyzedDocument((JObject)d));
            Paragraphs = List(json["paragraphs"], p => new DocumentParagraph { Content = (string)p["content"] });
            Tables = List(json["tables"], t => new DocumentTable((JObject)t));
        }

        public IReadOnlyList<AnalyzedDocument> Documents { get; }
        public IReadOnlyList<DocumentParagraph> Paragraphs { get; }
        public IReadOnlyList<DocumentTable> Tables { get; }

        internal static IReadOnlyList<T> List<T>(JToken array, Func<JToken, T> make) => (array?.Children() ?? Enumerable.Empty<JToken>()).Select(make).ToList();

        internal static IReadOnlyDictionary<string, T> Map<T>(JToken obj, Func<JToken, T> make) =>
            ((obj as JObject)?.Properties() ?? Enumerable.Empty<JProperty>()).ToDictionary(p => p.Name, p => make(p.Value));
    }

    public class AnalyzedDocument
    {
        internal AnalyzedDocument(JObject json) { Fields = AnalyzeResult.Map(json["fields"], f => new DocumentField((JObject)f)); }
        public IReadOnlyDictionary<string, DocumentField> Fields { get; }
    }

    public class DocumentField
    {
        internal DocumentField(JObject json)
        {
            Type = new DocumentFieldType((string)json["type"]);
            Content = (string)json["content"];
            ValueList = AnalyzeResult.List(json["valueArray"], f => new DocumentField((JObject)f));
            ValueDictionary = AnalyzeResult.Map(json["valueObject"], f => new DocumentField((JObject)f));
            if (json["valueCurrency"] is JObject currency)
                ValueCurrency = new CurrencyValue { Amount = (double)currency["amount"], CurrencyCode = (string)currency["currencyCode"] };
            ValueDouble = (double?)json["valueNumber"];
            ValueLong = (long?)json["valueInteger"];
            ValueBoolean = (bool?)json["valueBoolean"];
        }

        public DocumentFieldType Type { get; }
        public string Content { get; }
        public IReadOnlyList<DocumentField> ValueList { get; }
        public IReadOnlyDictionary<string, DocumentField> ValueDictionary { get; }
        public CurrencyValue ValueCurrency { get; }
        public double? ValueDouble { get; }
        public long? ValueLong { get; }
        public bool? ValueBoolean { get; }
    }

    public class CurrencyValue
    {
        public double Amount { get; set; }
        public string CurrencyCode { get; set; }
    }

    /// <summary>
    /// Only Currency is predefined in this stub; the library's DocumentFieldType also names its
    /// other field types (string, date, number and more) as static members.
    /// </summary>
    public readonly struct DocumentFieldType : IEquatable<DocumentFieldType>
    {
        private readonly string value;
        public DocumentFieldType(string value) { this.value = value; }
        public static DocumentFieldType Currency { get; } = new DocumentFieldType("currency");
        public static bool operator ==(DocumentFieldType left, DocumentFieldType right) => left.Equals(right);
        public static bool operator !=(DocumentFieldType left, DocumentFieldType right) => !left.Equals(right);
        public bool Equals(DocumentFieldType other) => string.Equals(value, other.value, StringComparison.OrdinalIgnoreCase);
        public override bool Equals(object obj) => obj is DocumentFieldType other && Equals(other);
        public override int GetHashCode() => value?.ToLowerInvariant().GetHashCode() ?? 0;
        public override string ToString() => value;
    }

    public class DocumentParagraph
    {
        public string Content { get; set; }
    }

    public class DocumentTable
    {
        internal DocumentTable(JObject json)
        {
            ColumnCount = (int?)json["columnCount"] ?? 0;
            Cells = AnalyzeResult.List(json["cells"], c => new DocumentTableCell
            {
                Kind = (string)c["kind"],
                RowIndex = (int)c["rowIndex"],
                ColumnIndex = (int)c["columnIndex"],
                Content = (string)c["content"]
            });
            if (json["caption"] is JObject caption) Caption = new DocumentCaption { Content = (string)caption["content"] };
        }

        public int ColumnCount { get; }
        public IReadOnlyList<DocumentTableCell> Cells { get; }
        public DocumentCaption Caption { get; }
    }

    public class DocumentTableCell
    {
        /// <summary>
        /// Kind is a plain string in this stub, taken as the JSON gives it; the library exposes it
        /// as a nullable DocumentTableCellKind.
        /// </summary>
        public string Kind { get; set; }
        public int RowIndex { get; set; }
        public int ColumnIndex { get; set; }
        public string Content { get; set; }
    }

    public class DocumentCaption
    {
        public string Content { get; set; }
    }

    public class DocumentModelDetails
    {
        internal DocumentModelDetails(JObject json)
        {
            ModelId = (string)json["modelId"];
            Description = (string)json["description"];
            DocTypes = AnalyzeResult.Map(json["docTypes"], d => new DocumentTypeDetails((JObject)d));
        }

        public string ModelId { get; }
        public string Description { get; }
        public IReadOnlyDictionary<string, DocumentTypeDetails> DocTypes { get; }
    }

    public class DocumentTypeDetails
    {
        internal DocumentTypeDetails(JObject json) { FieldSchema = AnalyzeResult.Map(json["fieldSchema"], f => new DocumentFieldSchema { Type = new DocumentFieldType((string)f["type"]) }); }
        public IReadOnlyDictionary<string, DocumentFieldSchema> FieldSchema { get; }
    }

    public class DocumentFieldSchema
    {
        public DocumentFieldType Type { get; set; }
    }
}
