using System;
using System.Globalization;
using System.Text;

namespace AlreLor.Utilities
{
    /// <summary>Converts between text and its C# string-literal escaped form (e.g. "\t" and a tab).</summary>
    public static class StringFromCSharp
    {
        /// <summary>Unescapes C# escape sequences; surrounding double quotes, if any, are removed.</summary>
        public static string StringFromCSharpLiteral(string text)
        {
            if (string.IsNullOrEmpty(text)) return text;
            // Quotes are removed only when both ends have one, so a single '"' stays as it is.
            if (text.Length >= 2 && text[0] == '"' && text[text.Length - 1] == '"') text = text.Substring(1, text.Length - 2);
            var sb = new StringBuilder(text.Length);
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                // A backslash as the last character has nothing to escape and is kept literally.
                if (c != '\\' || i == text.Length - 1) { sb.Append(c); continue; }
                char e = text[++i];
                switch (e)
                {
                    case 'n': sb.Append('\n'); break;
                    case 'r': sb.Append('\r'); break;
                    case 't': sb.Append('\t'); break;
                    case '0': sb.Append('\0'); break;
                    case 'a': sb.Append('\a'); break;
                    case 'b': sb.Append('\b'); break;
                    case 'f': sb.Append('\f'); break;
                    case 'v': sb.Append('\v'); break;
                    case 'u':
                    case 'x':
                    case 'U':
                        int max = e == 'U' ? 8 : 4, len = 0;
                        while (len < max && i + 1 + len < text.Length && Uri.IsHexDigit(text[i + 1 + len])) len++;
                        if (len == 0 || (e != 'x' && len != max)) { sb.Append('\\').Append(e); break; }
                        // ConvertFromUtf32 turns a \U value above FFFF into a surrogate pair; a
                        // value in the surrogate range or above 10FFFF throws
                        // ArgumentOutOfRangeException.
                        sb.Append(char.ConvertFromUtf32(int.Parse(text.Substring(i + 1, len), NumberStyles.HexNumber)));
                        // Skips the consumed hex digits; the loop's own increment then moves past
                        // the last one.
                        i += len;
                        break;
                    default: sb.Append(e); break; // \\ \" \' and unknown escapes give the character itself
                }
            }
            return sb.ToString();
        }

        public static char CharFromCSharpLiteral(string text)
        {
            // Escapes are decoded first, so "'\t'" becomes a quoted tab before the single quotes
            // are removed; null or empty input gives '\0'.
            string s = StringFromCSharpLiteral(text);
            if (string.IsNullOrEmpty(s)) return '\0';
            if (s.Length >= 2 && s[0] == '\'' && s[s.Length - 1] == '\'') s = s.Substring(1, s.Length - 2);
            return s[0];
        }

        /// <summary>Escapes the text as a C# literal, with surrounding double quotes if addQuotes.</summary>
        public static string ToEscapedCSharpLiteral(string text, bool addQuotes)
        {
            var sb = new StringBuilder();
            // Null is handled as empty, giving "" or, with addQuotes, a pair of double quotes.
            foreach (char c in text ?? "")
            {
                switch (c)
                {
                    case '\\': sb.Append(@"\\"); break;
                    case '"': sb.Append("\\\""); break;
                    case '\n': sb.Append(@"\n"); break;
                    case '\r': sb.Append(@"\r"); break;
                    case '\t': sb.Append(@"\t"); break;
                    case '\0': sb.Append(@"\0"); break;
                    default:
                        if (char.IsControl(c)) sb.Append("\\u").Append(((int)c).ToString("x4"));
                        else sb.Append(c);
                        break;
                }
            }
            return addQuotes ? "\"" + sb + "\"" : sb.ToString();
        }
    }
}
