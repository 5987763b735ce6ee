/*
 * Builds and configures log input readers (ILogParserInputContext) from a format name or from a
 * command-line style properties string. A private enum lists the accepted format names, and a
 * switch maps each name to a reader class. A static, thread-safe cache can hold default property
 * objects for each format; when present, they are copied onto a freshly created reader.
 * CreateReader layers settings in a fixed order: cached or factory defaults first, then an
 * optional config file, then the properties string, with later layers overriding earlier ones.
 */
using AlreLor.InputOutput;
using AlreLor.LogParser;
using AlreLor.LogParser.InputFormats;
using AlreLor.RunningApplication;
using AlreLor.Utilities;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace AlreLor.UniversalLogParser.Common
{
    public class ParsingReaderFactory
    {
        /// <summary>
        /// Returns one (name, description) pair per InputTypes member, in ascending numeric order
        /// as Enum.GetValues yields them: EVT (1) comes first and EVTXP (16) last. The name is the
        /// string that CreateReader and GetInputFormatPropertiesObject accept.
        /// </summary>
        public static List<Tuple<string, string>> GetAllInputFormats()
        {
            List<Tuple<string, string>> allFormats = new List<Tuple<string, string>>();

            Array itemCollection = Enum.GetValues(typeof(ParsingReaderFactory.InputTypes));
            foreach (var item in itemCollection)
            {
                ParsingReaderFactory.InputTypes format = (ParsingReaderFactory.InputTypes)item;
                allFormats.Add(new Tuple<string, string>(format.ToString(), format.GetEnumDescription()));
            }

            return allFormats;
        }

        /// <summary>
        /// Default property objects keyed by format name, matched case-insensitively so "csv" and
        /// "CSV" share one entry; ConcurrentDictionary lets setters and the factory run on
        /// different threads without extra locking.
        /// </summary>
        private static ConcurrentDictionary<string, ILogParserInputContext> m_defaultOptions = new ConcurrentDictionary<string, ILogParserInputContext>(System.StringComparer.InvariantCultureIgnoreCase);
        /// <summary>
        /// Replaces any earlier entry for inputType; passing null removes the entry instead, so
        /// null is never stored in the cache.
        /// </summary>
        public static void SetInputFormatDefaultProperties(string inputType, ILogParserInputContext defaultProperties)
        {
            if (null == defaultProperties)
                ResetInputFormatDefaultProperties(inputType);
            else
                m_defaultOptions.AddOrUpdate(inputType, defaultProperties, (key, existingVal) => defaultProperties);
        }
        /// <summary>
        /// Returns the removed defaults, or null when inputType had no entry.
        /// </summary>
        public static ILogParserInputContext ResetInputFormatDefaultProperties(string inputType)
        {
            ILogParserInputContext result = null;
            m_defaultOptions.TryRemove(inputType, out result);
            return result;
        }
        public static ILogParserInputContext GetInputFormatPropertiesObject(string inputType, bool bUseDefaultsCache = true)
        {
            try
            {
                ILogParserInputContext defaultProperties;
                if (bUseDefaultsCache && m_defaultOptions.TryGetValue(inputType, out defaultProperties))
                {
                    // A new instance is filled from a serialized dump of the cached defaults, so
                    // the returned reader is a different object from the one held in the cache.
                    object output = ParsingReaderFactory.GetInputFormatPropertiesObjectInternal(inputType);
                    SerializationHelpers.SetObject(ref output, SerializationHelpers.DumpObject(defaultProperties));

                    return (ILogParserInputContext)output;
                }
            }
            catch (Exception)
            {
                // A failure while applying cached defaults falls back to a reader with factory
                // defaults below; with a debugger attached the exception is rethrown instead.
                if (Debugger.IsAttached)
                    throw;
            }

            return ParsingReaderFactory.GetInputFormatPropertiesObjectInternal(inputType);
        }
        /// <summary>
        /// Matching ignores case, and Enum.TryParse also accepts numbers, so "4" yields the CSV
        /// reader. An undefined number such as "99" still parses, matches no case and ends in the
        /// NotImplementedException below rather than the ArgumentException.
        /// </summary>
        private static ILogParserInputContext GetInputFormatPropertiesObjectInternal(string inputType)
        {
            ParsingReaderFactory.InputTypes parsedInputType;
            if (false == Enum.TryParse<ParsingReaderFactory.InputTypes>(inputType.ToUpperInvariant(), true, out parsedInputType))
            {
                throw new ArgumentException("Unknown input format: " + inputType);
            }

            ILogParserInputContext recordReader = null;
            switch (parsedInputType)
            {
                case ParsingReaderFactory.InputTypes.CSV:
                    // CSV and TSV are DelimiterInputFormat with preset options, while Delimiter
                    // leaves them unset. These are verbatim strings, so @"\t" holds a backslash
                    // followed by t as text, not a tab character.
                    recordReader = new DelimiterInputFormat() { DelimiterOptions = { DelimiterCharacter = @",", QuoteCharacter = "\"", EscapeCharacter = @"\\" } };
                    break;
                case ParsingReaderFactory.InputTypes.TSV:
                    recordReader = new DelimiterInputFormat() { DelimiterOptions = { DelimiterCharacter = @"\t", QuoteCharacter = "\"", EscapeCharacter = @"\\" } };
                    break;
                case ParsingReaderFactory.InputTypes.Dates:
                    recordReader = new UltimateDatesTable();
                    break;
                case ParsingReaderFactory.InputTypes.Numbers:
                    recordReader = new UltimateNumbersTable();
                    break;
                case ParsingReaderFactory.InputTypes.log4jXML:
                    recordReader = new Log4jXmlReader();
                    break;
                case ParsingReaderFactory.InputTypes.RegEx:
                    recordReader = new GrokRecrodInputFormat();
                    break;
                case ParsingReaderFactory.InputTypes.JsonLog:
                    recordReader = new JsonInputReader();
                    break;
                case ParsingReaderFactory.InputTypes.CustomPlugin:
                    recordReader = new CustomDotNetPlugin();
                    break;
                case ParsingReaderFactory.InputTypes.Delimiter:
                    recordReader = new DelimiterInputFormat();
                    break;
                case ParsingReaderFactory.InputTypes.W3C:
                    recordReader = new W3CLogFormatEnhanced();
                    break;
                case ParsingReaderFactory.InputTypes.TextLine:
                    recordReader = new TextLineInputFormat();
                    break;
                case ParsingReaderFactory.InputTypes.TextWord:
                    recordReader = new TextWordInputFormat();
                    break;
                case ParsingReaderFactory.InputTypes.EVT:
                    recordReader = new WindowsEventLogEx();
                    break;
                case ParsingReaderFactory.InputTypes.EVTXECMD:
                    recordReader = new LogParser.InputFormats.EvtxECmdEventLogParser();
                    break;
                case ParsingReaderFactory.InputTypes.EVTXP:
                    recordReader = new WindowsEventLogXP();
                    break;
                case ParsingReaderFactory.InputTypes.MediaFiles:
                    recordReader = new LogParser.InputFormats.MediaFilesMetaDataInputFormat();
                    break;
                // Each of the 16 members has a case above; a member added to InputTypes without a
                // case lands here and is reported as deprecated.
                default:
                    break;
            }
            if (null == recordReader)
                throw new NotImplementedException(string.Format("Deprecated input format {0}", parsedInputType));

            return recordReader;
        }

        /// <summary>
        /// For CSV this yields: -- This is a sample "Comma-separated values" query. You can change
        /// query type and its properties from the toolbar.
        /// </summary>
        private static string GetSampleComment(ParsingReaderFactory.InputTypes CurrentLogType)
        {
            string sampleComment = "--";
            sampleComment = string.Format("{0} This is a sample \"{1}\" query. You can change query type and its properties from the toolbar.", sampleComment, CurrentLogType.GetEnumDescription());

            return sampleComment;
        }

        /// <summary>
        /// CurrentLogType is not read, so every format gets the same query.
        /// </summary>
        private static string GetSampleQuery(ParsingReaderFactory.InputTypes CurrentLogType)
        {
            return "SELECT * FROM 'c:\\LogFiles\\*.log' LIMIT 100";
        }

        /// <summary>
        /// The format comes from -i and is TextLine when no -i is given. A usefactorydefaults value
        /// of true skips the cached defaults. Errors from opening the config file and unknown -i
        /// values propagate to the caller.
        /// </summary>
        public static ILogParserInputContext CreateReader(string lplPropsString)
        {
            List<CommandLineArguments> allCommandLineArgs = new List<CommandLineArguments>();

            CommandLineArguments lplArgs = new CommandLineArguments(lplPropsString);
            // The first non-blank value among the i.config and config keys is used; when none is
            // set, no file is read.
            string configFile = new string[] { lplArgs["i.config"], lplArgs["i.config"], lplArgs["config"] }.FirstOrDefault(x => !string.IsNullOrWhiteSpace(x));
            if (null != configFile)
            {
                string configFileContents = null;
                using (Stream configFileStream = AlreLor.InputOutput.StreamFactory.GetStream(configFile))
                {
                    AdvancedTextReaderOptions trOptions = new AlreLor.InputOutput.AdvancedTextReaderOptions();
                    // # is set as the start-of-line comment marker, and it is also recognised
                    // after leading spaces.
                    trOptions.StartOfLineComment = "#";
                    trOptions.StartOfLineCommentCanStartWithSpaces = true;

                    AdvancedTextReader reader = new AlreLor.InputOutput.AdvancedTextReader(configFileStream, trOptions);
                    configFileContents = reader.ReadToEnd();
                }

                // The file content is parsed with the same CommandLineArguments parser as the
                // properties string, so it uses the same syntax.
                allCommandLineArgs.Add(new CommandLineArguments(configFileContents));
            }

            ParsingReaderFactory.InputTypes inputType = ParsingReaderFactory.InputTypes.TextLine;
            // A -i in the config file takes precedence, and the properties string's -i is read
            // only when the file has none. No upper-casing is done here, but TryParse is told to
            // ignore case.
            CommandLineArguments configInputArg = allCommandLineArgs.FirstOrDefault(x => null != x["i"]);
            if (null != configInputArg)
            {
                string inputTypeString = configInputArg["i"];
                if (false == Enum.TryParse<ParsingReaderFactory.InputTypes>(inputTypeString, true, out inputType))
                {
                    throw new Exception("Unknown input format in configuration file for the argument -i:" + configInputArg["i"]);
                }
            }
            else if (null != lplArgs["i"])
            {
                string inputTypeString = lplArgs["i"];
                if (false == Enum.TryParse<ParsingReaderFactory.InputTypes>(inputTypeString, true, out inputType))
                {
                    throw new Exception("Unknown input format for the argument -i:" + lplArgs["i"]);
                }
            }

            //initialize default recordreader object according to the input type
            bool bUseDefaultsCache = true;
            // Convert.ToBoolean accepts only "true" or "false" in any case; a value such as "1"
            // throws a FormatException to the caller.
            if (null != lplArgs["usefactorydefaults"] && Convert.ToBoolean(lplArgs["usefactorydefaults"]))
            {
                bUseDefaultsCache = false;
            }
            // When a property is set both in the config file and in the properties string, the
            // value from the properties string is the one that remains.
            object output = ParsingReaderFactory.GetInputFormatPropertiesObject(inputType.ToString(), bUseDefaultsCache);

            //Overwrite defaults with all the config file properities if any.
            foreach (CommandLineArguments configObject in allCommandLineArgs)
                SerializationHelpers.SetObjectFromCmdLineString(ref output, configObject, "");

            //Overwrite with any command-line properties
            SerializationHelpers.SetObjectFromCmdLineString(ref output, lplArgs, "");

            return (ILogParserInputContext)output;
        }

        /// <summary>
        /// Member names are the accepted -i values and the cache keys, so renaming one changes what
        /// callers must pass. The descriptions feed GetAllInputFormats and the sample comment.
        /// </summary>
        private enum InputTypes
        {
            [EnumDescription("Windows event log reader")]
            EVT = 1,
            [EnumDescription("EvtxECmd parser for Windows event logs")]
            EVTXECMD = 2,
            [EnumDescription("Multi-line text parser using regular expressions (also supports Grok syntax)")]
            RegEx = 3,
            [EnumDescription("Comma-separated values")]
            CSV = 4,
            [EnumDescription("Tab-separated values")]
            TSV = 5,
            [EnumDescription("W3C format reader (IIS, FTP, Apache, ISA, Exchange, SMTP, MediaSvc, etc.)")]
            W3C = 6,
            [EnumDescription("Text line input format")]
            TextLine = 7,
            [EnumDescription("Text word input format")]
            TextWord = 8,
            [EnumDescription("Log4j/log4net XML Format")]
            log4jXML = 9,
            [EnumDescription("JSON formated log")]
            JsonLog = 10,
            [EnumDescription("Numbers table")]
            Numbers = 11,
            [EnumDescription("Media files information")]
            MediaFiles = 12,
            [EnumDescription("Delimiter-separated values")]
            Delimiter = 13,
            [EnumDescription("Dates table")]
            Dates = 14,
            [EnumDescription("Custom plugin built with Microsoft .Net")]
            CustomPlugin = 15,
            [EnumDescription("Windows event log reader using legacy Win32 API)")]
            EVTXP = 16,
        }
    }
}
