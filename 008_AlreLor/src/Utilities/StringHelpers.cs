/*
 * Independent static helpers for wrapping, splitting camel case, truncating, HTML and file-name
 * cleanup, placeholder and literal text replacement, and converting bytes to or from ASCII, Base64
 * and hex text; none of them keeps state.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace AlreLor.Utilities
{
    /// <summary>Small text helpers shared by the libraries and the UI.</summary>
    public static class StringHelpers
    {
        /// <summary>Wraps text at word boundaries so lines do not exceed maxLineLength (a longer single word stays whole).</summary>
        public static string WordWrap(string text, int maxLineLength)
        {
            // Null or empty text and a non-positive width are returned unchanged.
            if (string.IsNullOrEmpty(text) || maxLineLength <= 0) return text;
            var sb = new StringBuilder();
            // Existing line breaks are kept after normalising \r\n to \n; the output uses
            // Environment.NewLine.
            foreach (string line in text.Replace("\r\n", "\n").Split('\n'))
            {
                if (sb.Length > 0) sb.Append(Environment.NewLine);
                int len = 0;
                foreach (string word in line.Split(' '))
                {
                    // Example at width 5: "aa bb cc" gives "aa" then " bb" (2 + 1 + 2 = 5 fits),
                    // and "cc" (5 + 1 + 2 > 5) starts a new line.
                    if (len > 0 && len + 1 + word.Length > maxLineLength) { sb.Append(Environment.NewLine); len = 0; }
                    else if (len > 0) { sb.Append(' '); len++; }
                    sb.Append(word);
                    len += word.Length;
                }
            }
            return sb.ToString();
        }

        /// <summary>"GetCapitalizedFieldName" becomes "Get Capitalized Field Name".</summary>
        public static string GetCapitalizedFieldName(string text)
        {
            if (string.IsNullOrEmpty(text)) return text;
            // Inserts a space between a lowercase letter or digit and a capital, and before the
            // last capital of a run followed by lowercase: "XMLParser2Go" becomes "XML Parser2
            // Go".
            return Regex.Replace(text, @"(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " ");
        }

        /// <summary>Shortens text for display, keeping whole words where it can; newlines become spaces.</summary>
        public static string TruncateForDisplay(string text, int maxlength, bool addEllipsis = true)
        {
            if (text == null) return null;
            text = text.Replace("\r\n", " ").Replace('\n', ' ').Replace('\r', ' ');
            // The length check follows newline replacement, and text that fits is returned without
            // an ellipsis.
            if (text.Length <= maxlength) return text;
            string cut = text.Substring(0, maxlength);
            int space = cut.LastIndexOf(' ');
            // Cuts back to the last space only if it lies beyond half of maxlength: "one two
            // three" at 9 gives "one two...", which with the ellipsis can exceed maxlength.
            if (space > maxlength / 2) cut = cut.Substring(0, space);
            return addEllipsis ? cut.TrimEnd() + "..." : cut;
        }

        public static string ReplaceNonAlphaNumericChars(string text, string replacement)
        {
            // Keeps ASCII letters, digits, spaces and hyphens; each other character is replaced
            // separately, so "a_b!" with "" gives "ab".
            return text == null ? null : Regex.Replace(text, "[^a-zA-Z0-9 -]", replacement ?? "");
        }

        /// <summary>Replaces each match of pattern whose group 1 is a key of values by that value; other matches stay.</summary>
        public static string ReplacePlaceholders(string text, IDictionary<string, string> values, string pattern)
        {
            if (text == null || values == null) return text;
            // The pattern must capture the key in group 1: with @"\{(\w+)\}" and x mapped to "1",
            // "{x} {y}" becomes "1 {y}".
            return Regex.Replace(text, pattern, m => values.TryGetValue(m.Groups[1].Value, out string v) ? v : m.Value);
        }

        public static string RemoveChars(string text, params char[] chars)
        {
            return text == null ? null : new string(text.Where(c => !chars.Contains(c)).ToArray());
        }

        public static string HtmlEncode(string text) => WebUtility.HtmlEncode(text);

        /// <summary>HTML-encodes text and turns line breaks into &lt;br /&gt;.</summary>
        public static string StringToHtml(string text)
        {
            // A null result from HtmlEncode is passed through by ?. instead of the Replace calls.
            return HtmlEncode(text)?.Replace("\r\n", "\n").Replace("\n", "<br />");
        }

        public static string ReplaceInvalidFileNameChars(string fileName, string replacement)
        {
            if (fileName == null) return null;
            var sb = new StringBuilder();
            foreach (char c in fileName)
                if (Path.GetInvalidFileNameChars().Contains(c)) sb.Append(replacement); else sb.Append(c);
            return sb.ToString();
        }

        /// <summary>Bytes as ASCII text; unless keepControlChars, bytes outside printable ASCII become replaceChar.</summary>
        public static string ByteArrayToAsciiString(byte[] data, bool keepControlChars, char replaceChar)
        {
            if (data == null) return null;
            var sb = new StringBuilder(data.Length);
            foreach (byte b in data)
                sb.Append(keepControlChars || (b >= 32 && b < 127) ? (char)b : replaceChar);
            return sb.ToString();
        }

        /// <summary>
        /// Surrounding whitespace and line breaks are trimmed before decoding.
        /// </summary>
        public static byte[] Base64StringToByteArray(string text) => Convert.FromBase64String(text.Trim());

        /// <summary>"0A ff" or "0x0Aff" to bytes; whitespace and dashes are ignored.</summary>
        public static byte[] FromHexString(string hex)
        {
            // Example: "0x0A ff" becomes "0x0Aff", then "0Aff", giving bytes 0x0A and 0xFF; a
            // non-hex pair makes byte.Parse throw FormatException.
            hex = Regex.Replace(hex ?? "", @"\s|-", "");
            if (hex.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) hex = hex.Substring(2);
            if (hex.Length % 2 != 0) throw new FormatException("The hex string has an odd number of digits.");
            var bytes = new byte[hex.Length / 2];
            for (int i = 0; i < bytes.Length; i++) bytes[i] = byte.Parse(hex.Substring(i * 2, 2), NumberStyles.HexNumber);
            return bytes;
        }

        public static string ReplaceString(string text, string oldValue, string newValue, bool caseSensitive)
        {
            if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(oldValue)) return text;
            // The old value is escaped so it matches literally, and $ is doubled so the new value
            // is never read as a substitution such as $1.
            return Regex.Replace(text, Regex.Escape(oldValue), (newValue ?? "").Replace("$", "$$"),
                caseSensitive ? RegexOptions.None : RegexOptions.IgnoreCase);
        }
    }
}
