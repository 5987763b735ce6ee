/*
 * Reads and tidies the input grids stored as settings named InputsGrid1, InputsGrid2 and so on,
 * and fetches a custom auth header value over HTTP. A grid is tied to a DataTable by comparing the
 * table's sorted column names with the grid's sorted ParamName entries rather than by its caption.
 * The file also declares plain classes that map JSON token and login payloads.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Data;
using XMIoT.Framework;
using XMIoT.Framework.Settings;

namespace RalvaVik.RestApi
{
    class Helpers
    {

        /// <summary>
        /// Example: with dsIn holding table "Query", and InputsGrid1 captioned "Query" and
        /// InputsGrid2 captioned "Body", grid 2 is emptied to "[]", uncaptioned and hidden, and the
        /// walk ends when InputsGrid3 is not found.
        /// </summary>
        internal static void HideUnusedInputGrids(XMIoT.Framework.Settings.Settings settingsObj, DataSet dsIn)
        {
            int counter = 1;
            var settingName = "InputsGrid" + counter;

            // The pattern fails when Find returns null or a non-Grid setting, so the walk stops at
            // the first missing index even if later indexes exist.
            while (settingsObj.Find(settingName) is Grid setting)
            {
                var caption = setting.Caption ?? "";

                if (string.IsNullOrEmpty(caption) ||
                    !dsIn.Tables.Contains(caption))
                {
                    setting.Value = new JArray().ToString();
                    setting.Caption = "";
                    setting.Visible = false;
                }

                counter++;
                settingName = "InputsGrid" + counter;
            }
        }

        /// <summary>
        /// Returns (false, ParamValue) when the matching row has a non-blank ParamValue; otherwise
        /// (true, ParamMap or ""). When no grid matches the table's columns or no row names the
        /// parameter, the result is (true, "").
        /// </summary>
        internal static (bool UseValueMapping, string MapName) GetColumnValueOrMap(XMIoT.Framework.Configuration config, DataColumnCollection columns, string param, int tableCount)
        {
            for (int t = 1; t <= tableCount; t++)
            {
                var settingName = "InputsGrid" + t;
                if (config[settingName] != null)
                {
                    string s = config[settingName];
                    if (!string.IsNullOrEmpty(s))
                    {
                        var grid = new Grid();
                        grid.Value = s;

                        // Example: columns "name" and "id" give "id,name"; a grid whose ParamName
                        // entries are "name" and "id" gives the same string and so belongs to this
                        // table.
                        var ordCols = string.Join(",", columns
                             .Cast<DataColumn>().Select(x => x.ColumnName)
                             .OrderBy(x => x).ToList());
                        var ordGridParms = string.Join(",", grid.Rows.Select(x => x["ParamName"])
                                               .OrderBy(x => x).ToList());

                        if (ordCols == ordGridParms)
                        {
                            foreach (var p in grid.Rows)
                            {
                                if (p["ParamName"].ToString() == param)
                                {
                                    if (p.ContainsKey("ParamValue") && !string.IsNullOrWhiteSpace(p["ParamValue"]?.ToString()))
                                    {
                                        return (false, p["ParamValue"]?.ToString());
                                    }
                                    else
                                    {
                                        return (true, p["ParamMap"]?.ToString() ?? string.Empty);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return (true, string.Empty);
        }

        /// <summary>
        /// Uses the same grid matching as GetColumnValueOrMap but returns the raw ParamValue, or ""
        /// when it is null or no grid or row matches. The first matching grid and the first
        /// matching row win.
        /// </summary>
        internal static object GetColumnValue(XMIoT.Framework.Configuration config, DataColumnCollection columns, string param, int tableCount)
        {
            for (int t = 1; t <= tableCount; t++)
            {
                var settingName = "InputsGrid" + t;
                if (config[settingName] != null)
                {
                    string s = config[settingName];
                    if (!string.IsNullOrEmpty(s))
                    {
                        var grid = new Grid();
                        grid.Value = s;

                        var ordCols = string.Join(",", columns
                             .Cast<DataColumn>().Select(x => x.ColumnName)
                             .OrderBy(x => x).ToList());
                        var ordGridParms = string.Join(",", grid.Rows.Select(x => x["ParamName"])
                                               .OrderBy(x => x).ToList());

                        if (ordCols == ordGridParms)
                        {
                            foreach (var p in grid.Rows)
                            {
                                if (p["ParamName"].ToString() == param)
                                {
                                    return p["ParamValue"] ?? "";
                                }
                            }
                        }
                    }
                }
            }
            return "";
        }
        /// <summary>
        /// Posts the body to url and returns the string found at jpath in the JSON reply. Example:
        /// a reply of {"token":"abc"} with jpath "$.token" yields "abc".
        /// </summary>
        internal static string MakeCustomHeaderAuthRequest(string url, string method, string body, string jpath)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            // ISO-8859-1 encodes each character as one byte, and ContentLength is set from the
            // byte count before the body is written.
            byte[] requestBody = Encoding.GetEncoding("iso-8859-1").GetBytes(body);

            request.ContentLength = requestBody.Length;
            using (var dataStream = request.GetRequestStream())
            {
                dataStream.Write(requestBody, 0, requestBody.Length);
            }

            using (var response = (HttpWebResponse)request.GetResponse())
            using (Stream data = response.GetResponseStream())
            {
                if (data == null)
                    throw new Exception("Authentication response stream was null");
                
                using (var reader = new StreamReader(data))
                {
                    var responseText = reader.ReadToEnd();
                    return JToken.Parse(responseText).SelectToken(jpath).Value<string>();
                }
            }
        }
    }

    /// <summary>
    /// Maps a token response; ExpiryDate has no JSON name attribute, so Newtonsoft.Json matches it
    /// by its own property name.
    /// </summary>
    public class OAuthToken
    {
        [JsonProperty("access_token")]
        public string Token { get; set; }

        [JsonProperty("token_type")]
        public string Type { get; set; }

        [JsonProperty("expires_in")]
        public int ExpiresIn { get; set; }

        public DateTime ExpiryDate { get; set; }
    }

    /// <summary>
    /// Same shape as OAuthToken but with camel-case JSON names, ExpiresIn as a string and an added
    /// refresh token.
    /// </summary>
    public class BoonOAuthToken
    {
        [JsonProperty("idToken")]
        public string Token { get; set; }

        [JsonProperty("expiresIn")]
        public string ExpiresIn { get; set; }

        [JsonProperty("refreshToken")]
        public string RefreshToken { get; set; }

        [JsonProperty("tokenType")]
        public string Type { get; set; }

        public DateTime ExpiryDate { get; set; }
    }

    /// <summary>
    /// Login body serialised with lower-case "username" and "password" keys.
    /// </summary>
    public class BoonRequest
    {
        [JsonProperty("username")]
        public string username { get; set; }
        [JsonProperty("password")]
        public string password { get; set; }
    }
}
