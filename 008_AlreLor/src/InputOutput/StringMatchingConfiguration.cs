/*
 * Decides whether a string meets a configured condition: begins with, ends with, contains or is
 * enclosed by MatchingString, or matches a regular expression, each with a negated form. IsMatch
 * reads MatchingType and, for the two regex conditions, builds and caches the regex on first use.
 * It then calls the string helper chosen by the condition. Every setter here clears the cached
 * regex, so the next IsMatch rebuilds it from current values.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Text.RegularExpressions;
using AlreLor.TextUtils;

namespace AlreLor.InputOutput
{
    /// <summary>
    /// The converter is named by a string, so this assembly needs no compile-time reference to its
    /// type.
    /// </summary>
    [TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")]
    public class StringMatchingConfiguration
    {
        private string m_MatchingString = null;
        /// <summary>
        /// Built lazily in IsMatch and cleared by the setters, but not when a property of the
        /// assigned RegExConfiguration object is changed in place.
        /// </summary>
        private Regex _FilterConditionRegEx = null;
        private GrokRegExConfiguration m_RegExConfiguration = new GrokRegExConfiguration() { RegExPattern = "" };
        private MatchingCondition m_matchingType = MatchingCondition.None;

        [DefaultValue("")]
        [Description("String used by the selected matching type. For regex matching, set this to the regex pattern only when advanced regex configuration is not provided; otherwise it is ignored.")]
        public string MatchingString
        {
            get
            {
                return m_MatchingString;
            }
            set
            {
                m_MatchingString = value;
                this._FilterConditionRegEx = null;
            }
        }

        [Editor(
            "AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionConfigurationBuilder, AlreLor.RegExBuilder",
            typeof(UITypeEditor))]
        [Description("If set, this regex configuration is used for matching. Otherwise, when regex matching is selected, a regular expression is created from the MatchingString property.")]
        public GrokRegExConfiguration RegExConfiguration
        {
            get
            {
                return m_RegExConfiguration;
            }
            set
            {
                m_RegExConfiguration = value;
                this._FilterConditionRegEx = null;
                // Only a non-empty pattern changes the condition, and it always becomes
                // MatchRegularExpression, even if DoesNotMatchRegex was set. Set MatchingType
                // after this property to keep a negated regex condition.
                if (!string.IsNullOrEmpty(m_RegExConfiguration?.RegExPattern))
                    this.m_matchingType = MatchingCondition.MatchRegularExpression;
            }
        }

        [DefaultValue(MatchingCondition.None)]
        [Description("Condition used to match the input string (for example: always include, contains, begins with, ends with, enclosed, matches regex, etc.).")]
        public MatchingCondition MatchingType
        {
            get
            {
                 return m_matchingType;
            }
            set
            {
             this._FilterConditionRegEx = null;
             m_matchingType = value;
            }
        }

        public enum MatchingCondition
        {
            [Description("No condition; always include.")]
            None = 0,

            [Description("Include if it contains MatchingString.")]
            MatchIfContains,

            [Description("Include if it begins with MatchingString.")]
            MatchIfBeginsWith,

            [Description("Include if it ends with MatchingString.")]
            MatchIfEndsWith,

            [Description("Include if it begins and ends with MatchingString.")]
            MatchIfEnclosed,

            [Description("Include if it matches the regular expression specified by MatchingString.")]
            MatchRegularExpression,

            [Description("Exclude if it contains MatchingString.")]
            MatchIfDoesNotContain,

            [Description("Exclude if it begins with MatchingString.")]
            MatchIfDoesNotBeginsWith,

            [Description("Exclude if it ends with MatchingString.")]
            MatchIfDoesNotEndsWith,

            [Description("Exclude if it begins and ends with MatchingString.")]
            MatchIfNotEnclosedWith,

            [Description("Exclude if it matches the regular expression specified by MatchingString.")]
            DoesNotMatchRegex
        }

        public bool IsMatch(string line)
        {
            // None returns false before any regex work, so a configuration left at None never
            // matches any line.
            if (this.MatchingType == MatchingCondition.None)
                return false;

            //we do this here instead of in the setter of the matching type because the MatchingRegex isn't set 
            //until after the matchingtype.
            if ((this.MatchingType == MatchingCondition.MatchRegularExpression ||
                this.MatchingType == MatchingCondition.DoesNotMatchRegex))
            {
                if (this._FilterConditionRegEx == null)
                {

                    // An advanced configuration with a non-blank pattern takes precedence;
                    // MatchingString is used only when that pattern is blank or whitespace.
                    if (string.IsNullOrWhiteSpace(this.m_RegExConfiguration.RegExPattern))
                    {
                        // These options are fixed. Matching ignores case whatever
                        // StringComparisonType says, and IgnorePatternWhitespace drops unescaped
                        // spaces and treats # as a comment start. So the pattern error code
                        // matches errorcode but not error code.
                        this._FilterConditionRegEx = new Regex(
                        this.MatchingString,
                        RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.ExplicitCapture |
                        RegexOptions.Compiled |
                        RegexOptions.Singleline | RegexOptions.IgnorePatternWhitespace | RegexOptions.CultureInvariant);
                    }
                    else
                    {
                        this._FilterConditionRegEx = this.RegExConfiguration.MakeRegex(true);
                    }

                }
            }
            // Each negated case returns the inverse of the same helper: MatchIfDoesNotContain with
            // abc, tested on xyz, returns true.
            switch (this.MatchingType)
            {
                case MatchingCondition.MatchIfBeginsWith:
                    return BeginsWith(line, this.MatchingString);
                case MatchingCondition.MatchIfDoesNotBeginsWith:
                    return !BeginsWith(line, this.MatchingString);
                case MatchingCondition.MatchIfContains:
                    return Contains(line, this.MatchingString);
                case MatchingCondition.MatchIfDoesNotContain:
                    return !Contains(line, this.MatchingString);
                case MatchingCondition.MatchIfEnclosed:
                    return Enclosed(line, this.MatchingString);
                case MatchingCondition.MatchIfNotEnclosedWith:
                    return !Enclosed(line, this.MatchingString);
                case MatchingCondition.MatchIfEndsWith:
                    return EndsWith(line, this.MatchingString);
                case MatchingCondition.MatchIfDoesNotEndsWith:
                    return !EndsWith(line, this.MatchingString);
                case MatchingCondition.MatchRegularExpression:
                        // The regex was built above, so it is set in both regex cases.
                        return this._FilterConditionRegEx.IsMatch(line);
                case MatchingCondition.DoesNotMatchRegex:
                        return !this._FilterConditionRegEx.IsMatch(line);
            }
            // Reached only for values outside the enum, since None returns earlier and every named
            // value has a case.
            return false;
        }

        /// <summary>
        /// Used by the four string helpers only; the regex cases do not read it.
        /// </summary>
        [DefaultValue(StringComparison.OrdinalIgnoreCase)]
        [Description("Specifies the culture and case rules used when comparing strings (StringComparison).")]
        public StringComparison StringComparisonType { get; set; } = StringComparison.OrdinalIgnoreCase;

        /// <summary>
        /// An empty selector matches any line, because every string starts with, ends with and
        /// contains the empty string.
        /// </summary>
        public bool BeginsWith(string line, string selector)
        {
            return line.StartsWith(selector, this.StringComparisonType);
        }
        public bool EndsWith(string line, string selector)
        {
            return line.EndsWith(selector, this.StringComparisonType);
        }
        public bool Contains(string line, string selector)
        {
            return (line.IndexOf(selector, this.StringComparisonType) >= 0);
        }
        /// <summary>
        /// Start and end may overlap. With selector " (a double quote) the one-character line "
        /// counts as enclosed, and with selector ab the line ab does too.
        /// </summary>
        public bool Enclosed(string line, string selector)
        {
            return ((line.StartsWith(selector, this.StringComparisonType)) && (line.EndsWith(selector, this.StringComparisonType)));
        }

        /// <summary>
        /// Returns the same fixed label whatever the configuration holds.
        /// </summary>
        public override string ToString()
        {
            return "Matching Configuration";
        }
    }
}
