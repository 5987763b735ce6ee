/*
 * Holds the settings a line reader uses to split text into lines, drop empty, leading, trailing
 * and comment lines, apply extra filter rules and pick a code page. Each separator and
 * comment-marker string is stored twice. One copy is the text as entered. For non-empty values the
 * other is a char array, made once in the setter by
 * Utilities.StringFromCSharp.StringFromCSharpLiteral and handed out by the internal *Chars
 * getters. The start-of-line comment, empty-line flag, skip counts and code page are plain
 * auto-properties with no derived state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace AlreLor.InputOutput
{
    /// <summary>
    /// Defines settings for line- and record-based text reading.
    /// You can specify:
    ///   - how to split lines (LineSeparator)
    ///   - which lines are comments (start-of-line, end-of-line, multiline)
    ///   - whether to ignore empty lines
    ///   - how many lines to skip at the top/bottom of each file
    ///   - how to detect comments (StringComparisonType, StartOfLineCommentCanStartWithSpaces)
    ///   - advanced filtering rules via Filters
    /// </summary>
    [TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")]
    public class AdvancedTextReaderOptions
    {
        // properties backed by fields that need character arrays
        private string _LineSeparator = null;
        /// <summary>
        /// Written only by the LineSeparator setter, so it stays in step with the text only when
        /// the separator is changed through the property.
        /// </summary>
        private char[] _LineSeparatorChars = null;

        [DefaultValue("")]
        [Description("By default, a line is defined as a sequence of characters followed by a carriage return ('\\r'), a line feed ('\\n'), or a carriage return immediately followed by a line feed. The resulting string does not contain the terminating carriage return and/or line feed.")]
        public string LineSeparator
        {
            get
            {
                return this._LineSeparator;
            }
            // Null, empty, or the exact escaped text \r\n (backslash, r, backslash, n) all leave
            // the array null. Any other text, such as \t or ;, is converted and stored. The
            // comparison is exact, so \n alone or \R\N is converted.
            set
            {
                this._LineSeparator = value;
                if (string.IsNullOrEmpty(this._LineSeparator) || this._LineSeparator == "\\r\\n")
                    this._LineSeparatorChars = null;
                else
                    this._LineSeparatorChars = Utilities.StringFromCSharp.StringFromCSharpLiteral(this._LineSeparator).ToCharArray();
            }
        }

        [Description("Empty lines will be ignored when reading the text stream line by line.")]
        [DefaultValue(false)]
        public bool IgnoreEmptyLines { get; set; } = false;

        [Description("Skip the first N lines of each file when reading the text stream.")]
        [DefaultValue(0L)]
        public UInt32 SkipFirstLines { get; set; } = 0;

        [Description("Ignore the last N lines of each file when reading the text stream.")]
        [DefaultValue(0L)]
        public UInt32 IgnoreLastLines { get; set; } = 0;

        /// <summary>
        /// Returns the cached array instance itself on every call, or null in the cases the setter
        /// above lists.
        /// </summary>
        internal char[] LineSeparatorChars
        {
            get
            {
               return this._LineSeparatorChars;
            }
        }

        /// <summary>
        /// Same pairing of text and cached array as the line separator; each array is null while
        /// its string is null or empty.
        /// </summary>
        private string _EndOfLineComment = null;
        private char[] _EndOfLineCommentChars = null;
        private string _MultilineCommentStart = null;
        private char[] _MultilineCommentStartChars = null;
        private string _MultilineCommentEnd = null;
        private char[] _MultilineCommentEndChars = null;

        /// <summary>
        /// Comment markers are compared with this; string filters carry their own
        /// StringComparisonType. The default OrdinalIgnoreCase lets a marker of rem also catch REM.
        /// </summary>
        [Description("String comparison used for comment detection (for example, case-sensitive or case-insensitive).")]
        [DefaultValue(StringComparison.OrdinalIgnoreCase)]
        public StringComparison StringComparisonType { get; set; } = StringComparison.OrdinalIgnoreCase;

        /// <summary>
        /// Unlike the markers below, this string has no cached array and starts as empty rather
        /// than null.
        /// </summary>
        [Description("Ignore each line that starts with this string (for example, REM in Basic or # in W3C logs).")]
        [DefaultValue("")]
        public string StartOfLineComment { get; set; } = "";

        [Description("If true, leading spaces are ignored when checking for a start-of-line comment.")]
        [DefaultValue(true)]
        public bool StartOfLineCommentCanStartWithSpaces { get; set; } = true;

        [DefaultValue("")]
        [Description("Ignore text after this string until the end of the line (for example, // in C++ or -- in SQL).")]
        public string EndOfLineComment
        {
            get
            {
                return this._EndOfLineComment;
            }
            // Unlike the line separator, every non-empty value is converted here, including the
            // escaped \r\n text.
            set
            {
                this._EndOfLineComment = value;
                if (string.IsNullOrEmpty(this._EndOfLineComment))
                    this._EndOfLineCommentChars = null;
                else
                    this._EndOfLineCommentChars = Utilities.StringFromCSharp.StringFromCSharpLiteral(this._EndOfLineComment).ToCharArray();
            }
        }

        internal char[] EndOfLineCommentChars
        {
            get
            {
                return this._EndOfLineCommentChars;
            }
        }

        [Description("Ignore all text (including new lines) between MultilineCommentStart and MultilineCommentEnd (for example, /* ... */ in C++).")]
        [DefaultValue("")]
        public string MultilineCommentStart
        {
            get
            {
                return this._MultilineCommentStart;
            }
            // Start and end are set independently and nothing checks that both are given, so a
            // start marker with an empty end yields a start array and a null end array.
            set
            {
                this._MultilineCommentStart = value;
                if (string.IsNullOrEmpty(this._MultilineCommentStart))
                    this._MultilineCommentStartChars = null;
                else
                    this._MultilineCommentStartChars = Utilities.StringFromCSharp.StringFromCSharpLiteral(this._MultilineCommentStart).ToCharArray();
            }
        }

        internal char[] MultilineCommentStartChars
        {
            get
            {
                return this._MultilineCommentStartChars;
            }
        }

        [Description("Ignore all text (including new lines) between MultilineCommentStart and MultilineCommentEnd (for example, /* ... */ in C++).")]
        [DefaultValue("")]
        public string MultilineCommentEnd
        {
            get
            {
                return this._MultilineCommentEnd;
            }
            set
            {
                this._MultilineCommentEnd = value;
                if (string.IsNullOrEmpty(this._MultilineCommentEnd))
                    this._MultilineCommentEndChars = null;
                else
                    this._MultilineCommentEndChars = Utilities.StringFromCSharp.StringFromCSharpLiteral(this._MultilineCommentEnd).ToCharArray();
            }
        }

        internal char[] MultilineCommentEndChars
        {
            get
            {
                return this._MultilineCommentEndChars;
            }
        }

        private List<StringMatchingConfiguration> _LineFilters = null;
        [Description("Advanced line filters (for additional rules that ignore text lines). Most users won't need this.")]
        [TypeConverter(typeof(CollectionConverter))]
        public List<StringMatchingConfiguration> Filters
        {
            // The list is created on first read, and assigning null only makes the next read
            // create a new empty list, so this getter never returns null.
            get
            {
                if (this._LineFilters == null)
                    this._LineFilters = new List<StringMatchingConfiguration>();
                return this._LineFilters;
            }
            set
            {
                this._LineFilters = value;
            }

        }

        /// <summary>
        /// UTF8.CodePage is 65001, so the initializer and the DefaultValue agree.
        /// </summary>
        [Description("Code page for the log files. Default is UTF-8 (65001).")]
        [DefaultValue(65001)]
        public int CodePage { get; set; } = System.Text.Encoding.UTF8.CodePage;

        /// <summary>
        /// Returns the same fixed label whatever the settings hold.
        /// </summary>
        public override string ToString()
        {
            return "Advanced Text Reader Configuration";
        }
    }
}
