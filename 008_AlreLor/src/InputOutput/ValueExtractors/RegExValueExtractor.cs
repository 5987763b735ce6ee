/*
 * Splits a string into typed fields with a regular expression. The constructors build the regex
 * from a configuration or a raw pattern. When no fields were configured, Init derives one field
 * per named group and chooses the type and converter from a suffix in the group name. Parse then
 * fills each field's value from the match, looked up by group name by default.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;

using static AlreLor.InputOutput.ValueExtractors.ConvertHelpers;
using AlreLor.TextUtils;

namespace AlreLor.InputOutput.ValueExtractors
{
    public class RegExValueExtractor : StringValueExtractorBase
    {

        /// <summary>
        /// These default options for the pattern constructor make the match case-insensitive and
        /// multiline, let only named groups capture, compile the regex, and ignore whitespace
        /// inside the pattern.
        /// </summary>
        const RegexOptions m_defaultRegexOptions = RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.ExplicitCapture | RegexOptions.Compiled | RegexOptions.IgnorePatternWhitespace;

        public GrokRegExConfiguration RegExConfiguration { get; set; } = new GrokRegExConfiguration();

        public enum FieldDetectionTypeEnum { NamedGroups=1, GroupIndex=2, MatchIndex=3 };

        private FieldDetectionTypeEnum FieldsExtractionType { get; set; } = FieldDetectionTypeEnum.NamedGroups;

        /// <summary>
        /// The regular expression used in the parsing function
        /// </summary>
        private Regex m_RegEx = new Regex(@"(?<TextLine>.*)", RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.ExplicitCapture | RegexOptions.Compiled | RegexOptions.IgnorePatternWhitespace);
        
        /// <summary>
        /// Every constructor replaces the default single-group regex with one built from a
        /// configuration.
        /// </summary>
        public RegExValueExtractor(GrokRegExConfiguration regexcfg)
        {
            m_RegEx = regexcfg.MakeRegex(true);
        }

        public RegExValueExtractor(GrokRegExConfiguration regexcfg, string ConverterCulture) : base(ConverterCulture)
        {
            m_RegEx = regexcfg.MakeRegex(true);
        }

        /// <summary>
        /// The pattern is stored in this instance's own configuration with aliases turned off, so
        /// it is used as written.
        /// </summary>
        public RegExValueExtractor(string regexString, RegexOptions optins = m_defaultRegexOptions)
        {
            RegExConfiguration.SetRegExOptions(optins);
            RegExConfiguration.RegExPattern = regexString;
            RegExConfiguration.UseGrokAliases = false;
            m_RegEx = RegExConfiguration.MakeRegex(true);

        }

        protected override void Parse(string s)
        {
            // Each field gets one pass. In MatchIndex mode, field i takes the i-th match; in
            // GroupIndex mode, it takes group i, where group 0 is the whole match; otherwise it
            // takes the group named by the field's FieldName. The regex runs again for each field.
            for (int i = 0; i < Fields.Count; ++i)         
            {
                if (FieldsExtractionType == FieldDetectionTypeEnum.MatchIndex)
                {
                    MatchCollection mc = m_RegEx.Matches(s);
                    SetFieldValue(i, mc[i].Value);
                }
                else
                {
                    Match matcha = m_RegEx.Match(s);

                    if (FieldsExtractionType == FieldDetectionTypeEnum.NamedGroups) SetFieldValue(i, matcha.Groups[Fields[i].FieldName].Value);
                    else SetFieldValue(i, matcha.Groups[i].Value);
                }      
            }
        }

        /// <summary>
        /// "Idiotic" and specific conventions on field namings (for regexs) that MUST be fulfilled is defined in this function.
        /// </summary>
        public override void Init()
        {
            //If the fields are not allready specified from outside configuration, then try to buils them using the default rules (Idiotic but a reasonable specification set)
            if (Fields.Count == 0 && m_RegEx != null)
            {
                // Group "0" always names the whole match, so it is skipped.
                foreach (string s in m_RegEx.GetGroupNames())
                {
                    if (s != "0")
                    {
                        Type ft = typeof(string);
                        ConverterBase cb = null;
                        string clean = s;

                        // Suffixes are tested in this order and ignore case. __DATE and __TIME get
                        // date-only and time-only converters, and __BOOL or __BOOLEAN gets a
                        // boolean one. The datetime, integer and floating-point suffixes only set
                        // the type and leave the converter to GetDefaultConverter.
                        if (s.EndsWith("__DATE", StringComparison.OrdinalIgnoreCase))
                        {
                            ft = typeof(DateTime);
                            cb = new DateTimeConverterDateOnly();
                        }
                        else if (s.EndsWith("__TIME", StringComparison.OrdinalIgnoreCase))
                        {
                            ft = typeof(DateTime);
                            cb = new DateTimeConverterTimeOnly();
                        }
                        else if (s.EndsWith("__BOOL", StringComparison.OrdinalIgnoreCase) || s.EndsWith("__BOOLEAN", StringComparison.OrdinalIgnoreCase))
                        {
                            ft = typeof(bool);
                            cb = new BooleanConverter();
                        }
                        else if (s.EndsWith("__DATETIME", StringComparison.OrdinalIgnoreCase) || s.EndsWith("__TIMESTAMP", StringComparison.OrdinalIgnoreCase))
                        {
                            ft = typeof(DateTime);
                        }
                        else if(s.EndsWith("__INT", StringComparison.OrdinalIgnoreCase) || s.EndsWith("__INTEGER", StringComparison.OrdinalIgnoreCase))
                        {
                            ft = typeof(long);
                        }
                        else if (s.EndsWith("__FLOAT", StringComparison.OrdinalIgnoreCase) || s.EndsWith("__REAL", StringComparison.OrdinalIgnoreCase) || s.EndsWith("__DOUBLE", StringComparison.OrdinalIgnoreCase))
                        {
                            ft = typeof(double);
                        }

                        // A typed name loses everything from its last "__". For example,
                        // "Amount__FLOAT" becomes caption "Amount" with type double, while "Note",
                        // or an unrecognised "Note__X", stays a string with its name unchanged.
                        if(ft!=typeof(string)) clean = s.Substring(0, s.LastIndexOf("__", StringComparison.OrdinalIgnoreCase));
                        if (cb == null) cb = GetDefaultConverter(clean, ft, ConversionCultureInfo);
                        
                        // FieldName keeps the full group name because Parse looks groups up by it;
                        // only the caption is shortened.
                        FieldBase f = new FieldBase()
                        {
                            FieldName = s,
                            FieldType = ft,
                            Converter = cb,
                            FieldCaption = clean
                        };

                        Fields.Add(f);
                    }
                }
            }
        }

    }
}
