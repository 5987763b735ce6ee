using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using Xunit;
using XMIoT.Framework.Settings.Enums;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class AzureAIDITests
    {
        /// <summary>
        /// A document-analysis stand-in reading the text document it is sent: model "invoice" turns
        /// "Key: value" lines into fields ("12.50 EUR" into a currency, "Items" into a list), the
        /// layout model turns plain lines into paragraphs and "a|b" lines into a table.
        /// </summary>
        private static StandIn Service() => new StandIn((request, body) =>
        {
            // Any key other than "k" gets 401 with an empty JSON object.
            if (request.Headers["Ocp-Apim-Subscription-Key"] != "k") return (401, "{}");
            var path = request.Url.AbsolutePath;
            // The model lookup returns a schema in which Vendor is a string, Total is a currency
            // and Count is an integer.
            if (path.EndsWith("/documentModels/invoice"))
                return (200, "{'modelId': 'invoice', 'docTypes': {'invoice': {'fieldSchema': {'Vendor': {'type': 'string'}, 'Total': {'type': 'currency'}, 'Count': {'type': 'integer'}}}}}");
            if (path.EndsWith(":analyze"))
            {
                // The model name is the last path segment without ":analyze"; for example,
                // "invoice:analyze" gives "invoice".
                var model = path.Substring(path.LastIndexOf('/') + 1).Replace(":analyze", "");
                var text = Encoding.UTF8.GetString(Convert.FromBase64String((string)JObject.Parse(body)["base64Source"]));
                // '/' becomes '_' so the id stays a single path segment; the decoding step below
                // reverses this.
                var id = Convert.ToBase64String(Encoding.UTF8.GetBytes(model + "\n" + text)).Replace('/', '_');
                request.ResponseHeaders["Operation-Location"] = request.Url.GetLeftPart(UriPartial.Authority) + "/documentintelligence/documentModels/" + model + "/analyzeResults/" + id + "?api-version=2024-11-30";
                return (202, "");
            }
            // After decoding, the first line is the model name and the remaining lines are the
            // document's text.
            var parts = Encoding.UTF8.GetString(Convert.FromBase64String(path.Substring(path.LastIndexOf('/') + 1).Replace('_', '/'))).Split('\n');
            var lines = parts.Skip(1).ToList();
            var result = new JObject();
            if (parts[0] == "invoice")
            {
                var fields = new JObject();
                // Each line is split at its first ": ". For example, "Total: 12.50 EUR" has two
                // words with a number first, so it becomes a currency of 12.5 and EUR. "Items:
                // bolt,nut" becomes an array of objects with a Description each.
                foreach (var pair in lines.Select(l => l.Split(new[] { ": " }, 2, StringSplitOptions.None)))
                {
                    var money = pair[1].Split(' ');
                    fields[pair[0]] = pair[0] == "Items" ? new JObject { ["type"] = "array", ["valueArray"] = new JArray(pair[1].Split(',').Select(i => new JObject { ["type"] = "object", ["valueObject"] = new JObject { ["Description"] = new JObject { ["type"] = "string", ["content"] = i } } })) }
                        : money.Length == 2 && double.TryParse(money[0], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var amount) ? new JObject { ["type"] = "currency", ["content"] = pair[1], ["valueCurrency"] = new JObject { ["amount"] = amount, ["currencyCode"] = money[1] } }
                        : new JObject { ["type"] = "string", ["content"] = pair[1] };
                }
                result["documents"] = new JArray(new JObject { ["docType"] = "invoice", ["fields"] = fields });
            }
            else
            {
                // Lines with '|' become table rows, and the first row's cells are column headers.
                // Empty cells are dropped. For example, "Name|Qty|" keeps two headers, while
                // "bolt|2|x" gives columnCount 3.
                result["paragraphs"] = new JArray(lines.Where(l => !l.Contains("|")).Select(l => new JObject { ["content"] = l }));
                var rows = lines.Where(l => l.Contains("|")).Select(l => l.Split('|')).ToList();
                result["tables"] = new JArray(new JObject
                {
                    ["rowCount"] = rows.Count, ["columnCount"] = rows.Max(r => r.Length),
                    ["cells"] = new JArray(rows.SelectMany((r, ri) => r.Select((c, ci) => new JObject { ["kind"] = ri == 0 ? "columnHeader" : null, ["rowIndex"] = ri, ["columnIndex"] = ci, ["content"] = c }).Where(c => (string)c["content"] != "")))
                });
            }
            return (200, new JObject { ["status"] = "succeeded", ["analyzeResult"] = result }.ToString());
        });

        /// <summary>
        /// Settings are the endpoint, key "k", the model, and the Doc column as the file. There is
        /// one batch with one record, Id 1.
        /// </summary>
        private static JObject Analyse(string url, string model, string document) => Job("RalvaVik.AzureAIDI.ActionAgent, RalvaVikAzureAIDI", new JArray(
                Setting("TextBox", "EndPoint", url), Setting("TextBox", "APIKey", "k"), Setting("DropDown", "ModelId", model), Setting("DropDown", "File", "Doc")),
            "Id:Int,Doc:String", new[] { new[] { new { Id = 1, Doc = document } } });

        private static string Base64(string text) => Convert.ToBase64String(Encoding.UTF8.GetBytes(text));

        [Fact]
        public void Publishes_the_fields_of_the_analysed_document()
        {
            using (var service = Service())
            {
                // Expected outputs: Total splits into the number 12.5 plus TotalCurrency, Items is
                // serialised as a JSON string, and Id passes through from the input.
                var run = Run(Analyse(service.Url, "invoice", Base64("Vendor: Acme\nTotal: 12.50 EUR\nItems: bolt,nut")));

                var result = (JObject)run.Output().Single();
                Assert.Empty(run.Errors);
                Assert.Equal("Acme", (string)result["Vendor"]);
                Assert.Equal(12.5, (double)result["Total"]);
                Assert.Equal("EUR", (string)result["TotalCurrency"]);
                Assert.Equal("[{\"Description\":\"bolt\"},{\"Description\":\"nut\"}]", (string)result["Items"]);
                Assert.Equal(1, (int)result["Id"]);
            }
        }

        [Fact]
        public void Publishes_paragraphs_and_tables_when_the_model_has_no_document_types()
        {
            using (var service = Service())
            {
                // Paragraphs are keyed Paragraph0, Paragraph1 and so on. The table is keyed "Table
                // 0". The third column has no header cell, so it is published as "Cell 3".
                var run = Run(Analyse(service.Url, "prebuilt-layout", Base64("Hello\nWorld\nName|Qty|\nbolt|2|x")));

                var result = (JObject)run.Output().Single();
                Assert.Equal("[{\"Paragraph0\":\"Hello\"},{\"Paragraph1\":\"World\"}]", (string)result["Paragraphs"]);
                Assert.Equal("[{\"Table 0\":\"[{\\\"Name\\\":\\\"bolt\\\",\\\"Qty\\\":\\\"2\\\",\\\"Cell 3\\\":\\\"x\\\"}]\"}]", (string)result["Tables"]);
            }
        }

        [Fact]
        public void A_table_whose_header_cells_repeat_a_name_is_published_with_both_columns()
        {
            using (var service = Service())
            {
                // Both headers are "Qty", so the second column is published as "Qty 2" instead of
                // overwriting the first.
                var run = Run(Analyse(service.Url, "prebuilt-layout", Base64("Qty|Qty\n2|3")));

                Assert.Empty(run.Errors);
                Assert.Equal("[{\"Table 0\":\"[{\\\"Qty\\\":\\\"2\\\",\\\"Qty 2\\\":\\\"3\\\"}]\"}]", (string)run.Output().Single()["Tables"]);
            }
        }

        [Fact]
        public void Output_attributes_follow_the_model_field_schema()
        {
            using (var service = Service())
            {
                var agent = new RalvaVik.AzureAIDI.ActionAgent();
                agent.OnRequestParentOutputAttributes += (s, e) => e.ParentOutputs = new[] { new XMIoT.Framework.Attribute("Doc", XMIoT.Framework.Settings.Enums.Types.String) };

                var attributes = agent.GetOutputAttributes("Output", new Dictionary<string, string> { ["EndPoint"] = service.Url, ["APIKey"] = "k", ["ModelId"] = "invoice" });

                // Parent attributes come first, then the schema fields in order. The currency
                // Total adds TotalCurrency, and the integer Count maps to Long.
                Assert.Equal(new[] { ("Doc", Types.String), ("Vendor", Types.String), ("Total", Types.Double), ("TotalCurrency", Types.String), ("Count", Types.Long) }, attributes.Select(a => (a.Name, a.Type)));
            }
        }

        [Fact]
        public void A_document_that_is_not_base64_goes_to_the_error_output()
        {
            using (var service = Service())
            {
                // The Doc value cannot be base64-decoded. Nothing is published, and the input
                // record with Id 1 goes to the errors.
                var run = Run(Analyse(service.Url, "invoice", "not base64!"));

                Assert.Empty(run.Published);
                Assert.Equal(1, (int)run.Errors.Single().Events.Single()["Id"]);
            }
        }
    }
}
