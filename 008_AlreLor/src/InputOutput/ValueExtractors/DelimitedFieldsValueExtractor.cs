/*
 * Splits one line of delimited text into field values, following the quoting, escaping and
 * delimiter rules in Options, and builds the field list from a header line. The constructor only
 * stores the options, the header line and the rename spec. Init turns the header into typed,
 * uniquely named fields. Parse then stores the tokens of each record into those fields by
 * position, so Init has to run before Parse. Both go through ReadTokens, which calls NextToken
 * repeatedly; NextToken uses ReadQuoted, ReadTo and Skip, and all of them read the shared
 * m_options.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

using AlreLor.InputOutput;
using AlreLor.Utilities;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// DelimitedFieldsValueExtractor using the delimiter it is possible to set the value for each field.
    /// </summary>
    public class DelimitedFieldsValueExtractor : StringValueExtractorBase
    {
        #region Private enums/types

        /// <summary>
        /// EndOfRecord marks the last token of a line, and it can still carry that field's content,
        /// so consumers read Content from both kinds.
        /// </summary>
        enum TokenType
        {
            Token,
            EndOfRecord
        }

        /// <summary>
        /// This "private" class will help with data handling from the file
        /// </summary>
        class Token
        {
            /// <summary>
            /// Tells the token loop whether to stop after this token.
            /// </summary>
            public readonly TokenType Type;

            /// <summary>
            /// The field text with quotes and escapes removed; unquoted text is also trimmed.
            /// </summary>
            public readonly string Content;

            /// <summary>
            /// Used for empty fields, such as two adjacent delimiters, and for the empty closing
            /// token after a trailing delimiter or on an empty line.
            /// </summary>
            public Token(TokenType type) : this(type, String.Empty) { }

            public Token(TokenType type, string content)
            {
                Type = type;
                Content = content;
            }
        }

        #endregion Private enums/types

        #region Options

        /// <summary>
        /// Stores each setting as a char, or as int arrays for the quote lists, and offers string
        /// forms for configuration. A '\0' char means the setting is not set.
        /// </summary>
        public class Options
        {
            [Description("Quotation character used to wrap field values (typically \"). Delimiters inside quotes are treated as part of the field. Quotes can be escaped using the EscapeCharacter (e.g., \\\" becomes \"). You can use 'tab', 'space', or standard C# string escaping (e.g., \\t for tab, \\\\ for \\, \\\" for \", etc.).")]
            [DefaultValue("\\\"")]
            public string QuoteCharacter
            {
                // Returns "" for '\0', the words "space" and "tab" for those characters, and
                // otherwise an escaped C# literal, the same spellings the setter recognises.
                get => QuoteCharacterInternal == '\0' ? "" :
                       QuoteCharacterInternal == ' ' ? "space" :
                       QuoteCharacterInternal == '\t' ? "tab" :
                       StringFromCSharp.ToEscapedCSharpLiteral(QuoteCharacterInternal.ToString(),false);
                // Trims the input, matches "space" or "tab" without regard to case, and otherwise
                // parses the text as a C# literal for a single character.
                set
                {
                    QuoteCharacterInternal = '\0';
                    value = value.Trim();
                    if (string.IsNullOrEmpty(value))
                        QuoteCharacterInternal = '\0';
                    if (value.Equals("space", StringComparison.OrdinalIgnoreCase))
                        QuoteCharacterInternal = ' ';
                    else if (value.Equals("tab", StringComparison.OrdinalIgnoreCase))
                        QuoteCharacterInternal = '\t';
                    else
                        QuoteCharacterInternal = StringFromCSharp.CharFromCSharpLiteral(value);
                }
            }

            /// <summary>
            /// Defaults to a double quote.
            /// </summary>
            internal char QuoteCharacterInternal { get; set; } = '\"';

            /// <summary>
            /// Each character of the parsed string becomes one start quote, and it is paired by
            /// position with the end quote list.
            /// </summary>
            [Description("Start quote characters for values enclosed in quotes (for example, [({<). If not set, QuoteCharacter is used. Delimiters inside quotes are treated as part of the field. Escaped quotes inside the field (e.g., \\\" becomes \") are supported. Use 'tab', 'space', or standard C# string escaping (e.g., \\t, \\\\, \\\" etc.).")]
            [DefaultValue("")]
            public string StartQuoteCharacters
            {
                // Checks only the first entry for '\0', space or tab; otherwise it joins every
                // entry back into one escaped literal.
                get => QuoteCharactersStartInternal == null || QuoteCharactersStartInternal.Length == 0 ? "" :
                       QuoteCharactersStartInternal[0] == '\0' ? "" :
                       QuoteCharactersStartInternal[0] == ' ' ? "space" :
                       QuoteCharactersStartInternal[0] == '\t' ? "tab" :
                       StringFromCSharp.ToEscapedCSharpLiteral(string.Concat(QuoteCharactersStartInternal.Select(code => (char)code)),false);
                // The whole parsed string is kept, one int per character, so "[(" gives two start
                // quotes.
                set
                {
                    QuoteCharactersStartInternal = null;
                    value = value.Trim();
                    if (string.IsNullOrEmpty(value))
                        QuoteCharactersStartInternal = null;
                    if (value.Equals("space", StringComparison.OrdinalIgnoreCase))
                        QuoteCharactersStartInternal = new int[] { ' ' };
                    else if (value.Equals("tab", StringComparison.OrdinalIgnoreCase))
                        QuoteCharactersStartInternal = new int[] { '\t' };
                    else
                        QuoteCharactersStartInternal = StringFromCSharp.StringFromCSharpLiteral(value).Select(x => (int)x).ToArray();
                }
            }

            /// <summary>
            /// Stored as ints so the values compare directly with StringReader.Peek results. They
            /// are used in addition to QuoteCharacterInternal, not instead of it.
            /// </summary>
            internal int[] QuoteCharactersStartInternal { get; set; } = null;

            /// <summary>
            /// Entry n closes values opened by start entry n. The pairing is used only when both
            /// lists are non-empty.
            /// </summary>
            [Description("End quote characters for values enclosed in quotes (for example, ])}>). If not set, QuoteCharacter is used. Delimiters inside quotes are treated as part of the field. Escaped quotes inside the field (e.g., \\\" becomes \") are supported. Use 'tab', 'space', or standard C# string escaping (e.g., \\t, \\\\, \\\" etc.).")]
            [DefaultValue("")]
            public string EndQuoteCharacter
            {
                // Works like the start getter: only the first entry is checked for the special
                // spellings.
                get => QuoteCharactersEndInternal == null || QuoteCharactersEndInternal.Length == 0 ? "" :
                       QuoteCharactersEndInternal[0] == '\0' ? "" :
                       QuoteCharactersEndInternal[0] == ' ' ? "space" :
                       QuoteCharactersEndInternal[0] == '\t' ? "tab" :
                       StringFromCSharp.ToEscapedCSharpLiteral(string.Concat(QuoteCharactersEndInternal.Select(code => (char)code)),false);
                set
                {
                    QuoteCharactersEndInternal = null;
                    value = value.Trim();
                    if (string.IsNullOrEmpty(value))
                        QuoteCharactersEndInternal = null;
                    if (value.Equals("space", StringComparison.OrdinalIgnoreCase))
                        QuoteCharactersEndInternal = new int[] { ' ' };
                    else if (value.Equals("tab", StringComparison.OrdinalIgnoreCase))
                        QuoteCharactersEndInternal = new int[] { '\t' };
                    else
                        QuoteCharactersEndInternal = StringFromCSharp.StringFromCSharpLiteral(value).Select(x => (int)x).ToArray();
                }
            }

            /// <summary>
            /// Null means values are closed only by QuoteCharacterInternal, unless this char is
            /// listed here.
            /// </summary>
            internal int[] QuoteCharactersEndInternal { get; set; } = null;

            /// <summary>
            /// The escape only has an effect inside a quoted read, and only when it comes right
            /// before an end-quote character.
            /// </summary>
            [Description("Escape character used to escape quote characters within fields (typically \\). You can use 'tab', 'space', or standard C# string escaping (e.g., \\t for tab, \\\\ for \\, \\\" for \", etc.).")]
            [DefaultValue("\\\\")]
            public string EscapeCharacter
            {
                get => EscapeCharacterInternal == '\0' ? "" :
                       EscapeCharacterInternal == ' ' ? "space" :
                       EscapeCharacterInternal == '\t' ? "tab" :
                       StringFromCSharp.ToEscapedCSharpLiteral(EscapeCharacterInternal.ToString(),false);
                set
                {
                    value = value.Trim();
                    if (string.IsNullOrEmpty(value))
                        EscapeCharacterInternal = '\0';
                    if (value.Equals("space", StringComparison.OrdinalIgnoreCase))
                        EscapeCharacterInternal = ' ';
                    else if (value.Equals("tab", StringComparison.OrdinalIgnoreCase))
                        EscapeCharacterInternal = '\t';
                    else
                        EscapeCharacterInternal = StringFromCSharp.CharFromCSharpLiteral(value);
                }
            }

            /// <summary>
            /// Defaults to a backslash.
            /// </summary>
            internal char EscapeCharacterInternal { get; set; } = '\\';

            /// <summary>
            /// An empty value stores '\0', which makes Parse and ReadTokens treat the whole line as
            /// one field.
            /// </summary>
            [Description("Field delimiter character. You can use 'tab', 'space', or standard C# string escaping (e.g., \\t for tab, \\\\ for \\, \\\" for \", etc.). Leave empty to read the entire line as a single field.")]
            [DefaultValue(",")]
            public string DelimiterCharacter
            {
                get => DelimiterCharacterInternal == '\0' ? "" :
                       DelimiterCharacterInternal == ' ' ? "space" :
                       DelimiterCharacterInternal == '\t' ? "tab" :
                       StringFromCSharp.ToEscapedCSharpLiteral(DelimiterCharacterInternal.ToString(),false);
                set
                {
                    value = value.Trim();
                    if (string.IsNullOrEmpty(value))
                        DelimiterCharacterInternal = '\0';
                    if (value.Equals("space", StringComparison.OrdinalIgnoreCase))
                        DelimiterCharacterInternal = ' ';
                    else if (value.Equals("tab", StringComparison.OrdinalIgnoreCase))
                        DelimiterCharacterInternal = '\t';
                    else
                        DelimiterCharacterInternal = StringFromCSharp.CharFromCSharpLiteral(value);
                }
            }

            /// <summary>
            /// Defaults to a comma.
            /// </summary>
            internal char DelimiterCharacterInternal { get; set; } = ',';

            /// <summary>
            /// When false, header tokens are used only to count columns, and the fields are named
            /// Field1, Field2 and so on.
            /// </summary>
            [Description("Indicates that the first record is a header row containing field names.")]
            [DefaultValue(true)]
            public bool HasHeaderRow { get; set; } = true;

            public Options()
            {
            }

            /// <summary>
            /// A plain character search; with a '\0' delimiter it looks for a NUL character.
            /// </summary>
            public bool LineHasDelimiter(string s) => s.Contains(DelimiterCharacterInternal);

            public char GetDelimiterChar() => DelimiterCharacterInternal;

            /// <summary>
            /// Leaves out the start and end quote lists and HasHeaderRow.
            /// </summary>
            public override string ToString()
            {
                return $"Options (QuoteCharacter = {QuoteCharacter}, EscapeCharacter = {EscapeCharacter}, DelimiterCharacter = {DelimiterCharacter})";
            }
        }

        #endregion Options

        #region Properties
        #endregion Properties

        #region Methods

        /// <summary>
        /// Raw header line; Init tokenizes it with the same rules as data lines.
        /// </summary>
        private string m_HeaderRow;
        /// <summary>
        /// Rename spec in the form "(a, b) as Name", read only by Init.
        /// </summary>
        private string m_HeaderReplacements;
        /// <summary>
        /// Shared by every tokenizer helper; it is read on each call, not copied.
        /// </summary>
        private Options m_options;

        /// <summary>
        /// convertCulture is passed to the base class and later reaches the default converters
        /// through ConversionCultureInfo.
        /// </summary>
        public DelimitedFieldsValueExtractor(Options options, string header = null, string convertCulture = null, string headerReplacements = null) : base(convertCulture)
        {
            m_options = options;
            m_HeaderRow = header;
            m_HeaderReplacements = headerReplacements;
        }

        /// <summary>
        /// Splits one record and writes each value into the base class fields by column position.
        /// </summary>
        protected override void Parse(string s)
        {
            // Single-field mode: the whole line goes untrimmed into field 0.
            if (m_options.DelimiterCharacterInternal == '\0')
            {
                SetFieldValue(0, s);
            }
            else
            {
                var reader = new StringReader(s);

                var tokens = ReadTokens(reader);

                // Tokens map to fields in order and stop once every field is filled. For example,
                // with two fields, "a,b,c" sets "a" and "b" and drops "c"; a shorter line leaves
                // the later fields unset by this call.
                int i = 0;

                foreach (var token in tokens)
                {
                    SetFieldValue(i, token.Content);

                    i++;

                    if (i >= Fields.Count)
                        break;
                }
            }
        }

        /// <summary>
        /// Builds Fields from m_HeaderRow: it reads type suffixes, removes duplicate names, and
        /// applies the renames in m_HeaderReplacements.
        /// </summary>
        public override void Init()
        {
            Dictionary<string, string> parsedHeaderReplacements = null;

            if (!string.IsNullOrWhiteSpace(m_HeaderReplacements))
            {
                // Matches "(list) as Name". The lazy fields group ends at the first ")", and the
                // name may contain letters, digits, _, brackets, parentheses, -, + or an escaped
                // comma "\,".
                var regHeaderReplacement = new Regex("(\\((?<fields>.*?)\\)\\s*as\\s*(?<CombinedFieldName>(?:[a-zA-Z0-9_\\[\\]\\(\\)\\-\\+]|(\\\\,))+))", RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);

                var headerReplacementsMatches = regHeaderReplacement.Matches(m_HeaderReplacements);

                foreach (Match headerReplacementsMatch in headerReplacementsMatches)
                {
                    // Escaped commas become a placeholder before the split, so "\," stays inside
                    // one key. For example, "(x\,y, z) as XZ" gives the keys "x,y" and "z", both
                    // mapped to "XZ".
                    string field = headerReplacementsMatch.Groups["fields"]?.Value?.Trim().Replace("\\,", "__THIS_IS_PACEHOLDER_FOR_ESCAPED_COMMA__");

                    // In the target name, "\," becomes a plain comma.
                    string combinedField = headerReplacementsMatch.Groups["CombinedFieldName"]?.Value?.Trim().Replace("\\,", ",");

                    if (!string.IsNullOrWhiteSpace(field) && !string.IsNullOrWhiteSpace(combinedField))
                    {
                        // Created only on the first valid match and compared without regard to
                        // case; it stays null when nothing matched, and then the rename step is
                        // skipped.
                        if (parsedHeaderReplacements == null)
                            parsedHeaderReplacements = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

                        var fields = field.Split(',');

                        foreach (var fld in fields)
                        {
                            var k = fld.Trim().Replace("__THIS_IS_PACEHOLDER_FOR_ESCAPED_COMMA__", ",");
                            // If a key appears in several matches, the last match wins.
                            parsedHeaderReplacements[k] = combinedField;
                        }
                    }
                }
            }

            var reader = new StringReader(m_HeaderRow ?? string.Empty);

            var tokens = ReadTokens(reader);

            // Rebuilt on every call, so an earlier Init's list is discarded.
            Fields = new List<FieldBase>();

            var headercounter = 1;

            // Fields was just emptied, so only the header check decides anything; a blank header
            // produces no fields.
            if (Fields.Count == 0 && !string.IsNullOrWhiteSpace(m_HeaderRow))
            {
                // The final EndOfRecord token counts as a column, so "a,b," produces "a", "b" and
                // "Field3".
                foreach (var token in tokens)
                {
                    Type fieldType = typeof(string);

                    // Header text is trimmed; blank names fall back to a name based on the column
                    // position.
                    string fieldName = m_options.HasHeaderRow ? token.Content.Trim() : string.Format("Field{0}", headercounter);

                    if (string.IsNullOrWhiteSpace(fieldName))
                        fieldName = string.Format("Field{0}", headercounter);

                    var fieldTypeMarker = fieldName;

                    // Ordered checks on the name suffix. "__DATETIME" does not match "__TIME"
                    // because it needs two underscores right before TIME. For example,
                    // "Created__DATE" gives the DateTime type.
                    if (fieldTypeMarker.EndsWith("__DATE", StringComparison.OrdinalIgnoreCase))
                    {
                        fieldType = typeof(DateTime);
                    }
                    else if (fieldTypeMarker.EndsWith("__TIME", StringComparison.OrdinalIgnoreCase))
                    {
                        fieldType = typeof(DateTime);
                    }
                    else if (fieldTypeMarker.EndsWith("__BOOL", StringComparison.OrdinalIgnoreCase)
                        || fieldTypeMarker.EndsWith("__BOOLEAN", StringComparison.OrdinalIgnoreCase))
                    {
                        fieldType = typeof(bool);
                    }
                    else if (fieldTypeMarker.EndsWith("__DATETIME", StringComparison.OrdinalIgnoreCase)
                        || fieldTypeMarker.EndsWith("__TIMESTAMP", StringComparison.OrdinalIgnoreCase))
                    {
                        fieldType = typeof(DateTime);
                    }
                    else if (fieldTypeMarker.EndsWith("__INT", StringComparison.OrdinalIgnoreCase)
                        || fieldTypeMarker.EndsWith("__INTEGER", StringComparison.OrdinalIgnoreCase))
                    {
                        fieldType = typeof(long);
                    }
                    else if (fieldTypeMarker.EndsWith("__FLOAT", StringComparison.OrdinalIgnoreCase)
                        || fieldTypeMarker.EndsWith("__REAL", StringComparison.OrdinalIgnoreCase)
                        || fieldTypeMarker.EndsWith("__DOUBLE", StringComparison.OrdinalIgnoreCase))
                    {
                        fieldType = typeof(double);
                    }

                    // Cuts at the last "__", so "a__b__INT" becomes "a__b" with the long type.
                    // Names without a known suffix keep any "__".
                    if (fieldType != typeof(string))
                        fieldName = fieldName.Substring(0, fieldName.LastIndexOf("__", StringComparison.OrdinalIgnoreCase));

                    string tryName = fieldName;

                    // Adds a counter until the name is neither reserved nor taken, ignoring case.
                    // For example, the headers "Id" and "id" become "Id" and "id1".
                    var i = 1;

                    while (IsReservedFieldName(tryName) || this.Fields.Any(f => String.Compare(f.FieldName, tryName, true) == 0))
                    {
                        tryName = $"{fieldName}{i}";
                        i++;
                    }

                    fieldName = tryName;

                    // The rename lookup uses the deduplicated name with its suffix removed, not
                    // the raw header text.
                    if (parsedHeaderReplacements != null)
                    {
                        // When the key is missing, TryGetValue sets fieldName to null; the
                        // assignment after this block restores it from tryName.
                        if (parsedHeaderReplacements.TryGetValue(tryName, out fieldName))
                        {
                            // The type is read again from the new name's suffix. If the new name
                            // has no suffix, the type found from the original header stays.
                            fieldTypeMarker = fieldName;

                            if (fieldTypeMarker.EndsWith("__DATE", StringComparison.OrdinalIgnoreCase))
                            {
                                fieldType = typeof(DateTime);
                            }
                            else if (fieldTypeMarker.EndsWith("__TIME", StringComparison.OrdinalIgnoreCase))
                            {
                                fieldType = typeof(DateTime);
                            }
                            else if (fieldTypeMarker.EndsWith("__BOOL", StringComparison.OrdinalIgnoreCase)
                                || fieldTypeMarker.EndsWith("__BOOLEAN", StringComparison.OrdinalIgnoreCase))
                            {
                                fieldType = typeof(bool);
                            }
                            else if (fieldTypeMarker.EndsWith("__DATETIME", StringComparison.OrdinalIgnoreCase)
                                || fieldTypeMarker.EndsWith("__TIMESTAMP", StringComparison.OrdinalIgnoreCase))
                            {
                                fieldType = typeof(DateTime);
                            }
                            else if (fieldTypeMarker.EndsWith("__INT", StringComparison.OrdinalIgnoreCase)
                                || fieldTypeMarker.EndsWith("__INTEGER", StringComparison.OrdinalIgnoreCase))
                            {
                                fieldType = typeof(long);
                            }
                            else if (fieldTypeMarker.EndsWith("__FLOAT", StringComparison.OrdinalIgnoreCase)
                                || fieldTypeMarker.EndsWith("__REAL", StringComparison.OrdinalIgnoreCase)
                                || fieldTypeMarker.EndsWith("__DOUBLE", StringComparison.OrdinalIgnoreCase))
                            {
                                fieldType = typeof(double);
                            }

                            // Removes the suffix only when the new name actually contains "__".
                            if (fieldType != typeof(string) && fieldName.LastIndexOf("__", StringComparison.OrdinalIgnoreCase) >= 0)
                                fieldName = fieldName.Substring(0, fieldName.LastIndexOf("__", StringComparison.OrdinalIgnoreCase));

                            tryName = fieldName;

                            // Deduplicates a second time, so two headers renamed to "Name" become
                            // "Name" and "Name1".
                            i = 1;

                            while (IsReservedFieldName(tryName) || this.Fields.Any(f => String.Compare(f.FieldName, tryName, true) == 0))
                            {
                                tryName = $"{fieldName}{i}";
                                i++;
                            }
                        }

                        fieldName = tryName;
                    }

                    // Caption and name are the same. The converter is chosen from the final name,
                    // type and culture.
                    var field = new FieldBase()
                    {
                        FieldName = fieldName,
                        FieldType = fieldType,
                        Converter = ConvertHelpers.GetDefaultConverter(fieldName, fieldType, ConversionCultureInfo),
                        FieldCaption = fieldName
                    };

                    Fields.Add(field);

                    // Counts every column, named or not, so a generated name like Field3 always
                    // matches the column's position.
                    headercounter++;
                }
            }
        }

        /// <summary>
        /// In delimiter mode, collects tokens until an EndOfRecord token. Every line therefore
        /// yields at least one token; an empty line yields a single empty EndOfRecord token.
        /// </summary>
        private IList<Token> ReadTokens(StringReader reader)
        {
            var result = new List<Token>();

            if (m_options.DelimiterCharacterInternal == '\0')
            {
                // Single-field mode: the rest of the input is one untrimmed token.
                result.Add(new Token(TokenType.Token, reader.ReadToEnd()));

                return result;
            }

            while (true)
            {
                Token token = this.NextToken(reader);
                if (token == default(Token))
                {
                    break;
                }
                result.Add(token);
                if (token.Type == TokenType.EndOfRecord)
                {
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Reads one field and leaves the reader just after its delimiter. It returns EndOfRecord
        /// when the line ends right after the field.
        /// </summary>
        private Token NextToken(StringReader reader)
        {
            // Leading whitespace is dropped, so " ,b" starts with an empty field.
            Skip(reader);

            string value = string.Empty;

            int nextChar = reader.Peek();

            // Handle immediate delimiter (empty field)
            if (nextChar == m_options.DelimiterCharacterInternal)
            {
                // The delimiter is consumed so the next call starts on the next field; ",," gives
                // consecutive empty tokens.
                reader.Read();
                return new Token(TokenType.Token);
            }

            if (IsQuoteCharacterStart(nextChar))
            {
                // By default a value is closed by QuoteCharacter. For example, with start "[(" and
                // end "])", '(' is at index 1 and is closed by ')'. A start character with no end
                // entry at its index falls back to QuoteCharacter.
                int quoteEndChar = m_options.QuoteCharacterInternal;

                if (m_options.QuoteCharactersStartInternal != null && m_options.QuoteCharactersStartInternal.Length > 0
                    && m_options.QuoteCharactersEndInternal != null && m_options.QuoteCharactersEndInternal.Length > 0)
                {
                    int index = Array.IndexOf(m_options.QuoteCharactersStartInternal, nextChar);
                    if (index >= 0 && index < m_options.QuoteCharactersEndInternal.Length)
                    {
                        quoteEndChar = m_options.QuoteCharactersEndInternal[index];
                    }
                }

                // Quoted content is not trimmed. Text after the closing quote that is neither
                // whitespace nor the delimiter is left for the next call as a separate token.
                value = ReadQuoted(reader, quoteEndChar);
                Skip(reader);
                if (IsEndOfStream(reader.Peek()))
                {
                    return new Token(TokenType.EndOfRecord, value);
                }

                if (IsDelimiter(reader.Peek()))
                {
                    reader.Read();
                }

                return new Token(TokenType.Token, value);
            }

            // Reached on an empty line or after a trailing delimiter, so the record ends with an
            // empty field.
            if (IsEndOfStream(nextChar))
            {
                return new Token(TokenType.EndOfRecord);
            }

            // Unquoted text is trimmed. Escapes are applied here only if the delimiter is itself
            // an end-quote character.
            value = ReadTo(reader, m_options.DelimiterCharacterInternal).Trim();
            Skip(reader);
            if (IsEndOfStream(reader.Peek()))
            {
                return new Token(TokenType.EndOfRecord, value);
            }

            if (IsDelimiter(reader.Peek()))
            {
                reader.Read();
            }

            return new Token(TokenType.Token, value);
        }

        /// <summary>
        /// Consumes the opening quote, reads up to the closing quote, and turns a doubled closing
        /// quote into one literal quote. For example, "a""b" gives a"b.
        /// </summary>
        private string ReadQuoted(StringReader reader, int endQuoteChar)
        {
            reader.Read();
            string text = this.ReadTo(reader, endQuoteChar);
            // Consumes the closing quote; for an unterminated value this Read simply returns -1 at
            // the end.
            reader.Read();
            if (reader.Peek() != endQuoteChar)
            {
                return text;
            }

            var stringBuilder = new StringBuilder(text);
            do
            {
                // Keeps the second quote of the pair as text, then continues to the next closing
                // quote.
                stringBuilder.Append((char)reader.Read());
                stringBuilder.Append(this.ReadTo(reader, endQuoteChar));
                reader.Read();
            }
            while (reader.Peek() == endQuoteChar);
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Stops before readTo or at the end of input, without consuming readTo.
        /// </summary>
        public string ReadTo(StringReader reader, int readTo)
        {
            var stringBuilder = new StringBuilder();
            while (reader.Peek() != -1 && reader.Peek() != readTo)
            {
                char c = (char)reader.Read();
                // Escapes apply only in quoted reads and only before an end-quote character; any
                // end quote counts, not just the one being read to. For example, a\"b gives a"b,
                // while a\nb keeps its backslash.
                if (IsEscapeCharacter(c) && IsQuoteCharacterEnd(readTo) && IsQuoteCharacterEnd(reader.Peek()))
                {
                    stringBuilder.Append((char)reader.Read());
                }
                else
                {
                    stringBuilder.Append(c);
                }
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Whitespace that is also the delimiter is kept, because IsWhiteSpace excludes it.
        /// </summary>
        private void Skip(StringReader reader)
        {
            while (IsWhiteSpace(reader.Peek()))
            {
                reader.Read();
            }
        }

        /// <summary>
        /// Both the start list and QuoteCharacter open quoted values; it is virtual so derived
        /// extractors can change the rule.
        /// </summary>
        protected virtual bool IsQuoteCharacterStart(int c)
        {
            if (m_options.QuoteCharactersStartInternal != null && m_options.QuoteCharactersStartInternal.Contains(c))
                return true;
            return c == m_options.QuoteCharacterInternal;
        }

        /// <summary>
        /// The same combined test for closing characters; ReadTo relies on it for escapes.
        /// </summary>
        protected virtual bool IsQuoteCharacterEnd(int c)
        {
            if (m_options.QuoteCharactersEndInternal != null && m_options.QuoteCharactersEndInternal.Contains(c))
                return true;
            return c == m_options.QuoteCharacterInternal;
        }

        private bool IsEscapeCharacter(int c)
        {
            return c == m_options.EscapeCharacterInternal;
        }

        /// <summary>
        /// -1 is what StringReader returns from Peek and Read at the end of input.
        /// </summary>
        private bool IsEndOfStream(int c)
        {
            return c == -1;
        }

        private bool IsDelimiter(int c)
        {
            return c == m_options.DelimiterCharacterInternal;
        }

        /// <summary>
        /// The delimiter check comes first so a tab or space delimiter is never skipped. For
        /// example, with a tab delimiter, "a&lt;tab&gt;&lt;tab&gt;b" gives "a", "" and "b".
        /// </summary>
        private bool IsWhiteSpace(int c)
        {
            if (IsDelimiter(c))
            {
                return false;
            }

            // Space, tab, carriage return and line feed.
            return c == 32 || c == 9 || c == 13 || c == 10;
        }

        #endregion Methods
    }
}
