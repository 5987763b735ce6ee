// Stands in for Interop.MSUtil, the type-library import of the log-query COM engine (LogParser.dll).
// The engine is not rebuilt: the input/output context classes are plain property bags holding the
// engine's default settings, and LogQueryClass reports that the engine is not available.

namespace MSUtil
{
    public class COMChartOutputContextClass
    {
        public string chartType { get; set; } = @"Line";
        public string categories { get; set; } = @"AUTO";
        public int maxCategoryLabels { get; set; } = 0;
        public string legend { get; set; } = @"AUTO";
        public string values { get; set; } = @"AUTO";
        public string groupSize { get; set; } = @"640x480";
        public string fileType { get; set; } = @"AUTO";
        public string config { get; set; } = @"";
        public string chartTitle { get; set; } = @"Auto";
        public string oTsFormat { get; set; } = @"yyyy-MM-dd hh:mm:ss";
        public bool view { get; set; } = false;
    }
    public class COMRegistryInputContextClass
    {
        public int recurse { get; set; } = -1;
        public string multiSZSep { get; set; } = @"|";
        public string binaryFormat { get; set; } = @"ASC";
    }
    public class COMTextLineInputContextClass
    {
        public int iCodepage { get; set; } = 0;
        public int recurse { get; set; } = 0;
        public bool splitLongLines { get; set; } = false;
        public string iCheckpoint { get; set; } = @"";
    }
    public class COMTextWordInputContextClass
    {
        public int iCodepage { get; set; } = 0;
        public int recurse { get; set; } = 0;
        public string iCheckpoint { get; set; } = @"";
    }
    public class COMTSVInputContextClass
    {
        public int nSep { get; set; } = 1;
        public bool fixedSep { get; set; } = false;
        public int iCodepage { get; set; } = 0;
        public int dtLines { get; set; } = 100;
        public bool headerRow { get; set; } = true;
        public string iHeaderFile { get; set; } = @"";
        public int nFields { get; set; } = -1;
        public int nSkipLines { get; set; } = 0;
        public string iSeparator { get; set; } = @"'tab'";
        public string lineFilter { get; set; } = @"";
        public string iTsFormat { get; set; } = @"yyyy-MM-dd hh:mm:ss";
        public string iCheckpoint { get; set; } = @"";
    }
    public class COMURLScanLogInputContextClass
    {
        public string iCheckpoint { get; set; } = @"";
    }
    public class COMW3CInputContextClass
    {
        public int iCodepage { get; set; } = 0;
        public int dtLines { get; set; } = 10;
        public bool dQuotes { get; set; } = false;
        public string separator { get; set; } = @"'auto'";
    }
    public class COMXMLInputContextClass
    {
        public string rootXPath { get; set; } = @"";
        public string fMode { get; set; } = @"Auto";
        public string iTsFormat { get; set; } = @"yyyy-MM-dd?hh:mm:ss";
        public int dtNodes { get; set; } = -1;
        public string fNames { get; set; } = @"Compact";
    }
    public class COMCSVInputContextClass
    {
        public bool headerRow { get; set; } = true;
        public string iHeaderFile { get; set; } = @"";
        public string iDQuotes { get; set; } = @"Auto";
        public bool fixedFields { get; set; } = true;
        public int nFields { get; set; } = -1;
        public int dtLines { get; set; } = 10;
        public int nSkipLines { get; set; } = 0;
        public string comment { get; set; } = @"";
        public int iCodepage { get; set; } = 0;
        public string iTsFormat { get; set; } = @"yyyy-MM-dd hh:mm:ss";
        public string iCheckpoint { get; set; } = @"";
    }
    public class COMETWInputContextClass
    {
        public string providers { get; set; } = @"";
        public int dtEventsLog { get; set; } = 3000;
        public int dtEventsLive { get; set; } = 20;
        public int flushPeriod { get; set; } = 500;
        public bool ignoreEventTrace { get; set; } = true;
        public string fMode { get; set; } = @"FNames";
        public string compactModeSep { get; set; } = @"'|'";
        public bool expandEnums { get; set; } = true;
        public bool ignoreLostEvents { get; set; } = true;
        public string schemaServer { get; set; } = @"";
    }
    public class COMEventLogInputContextClass
    {
        public bool fullText { get; set; } = true;
        public bool resolveSIDs { get; set; } = false;
        public bool formatMsg { get; set; } = true;
        public string msgErrorMode { get; set; } = @"MSG";
        public bool fullEventCode { get; set; } = false;
        public string direction { get; set; } = @"FW";
        public string stringsSep { get; set; } = @"|";
        public string iCheckpoint { get; set; } = @"";
        public string binaryFormat { get; set; } = @"HEX";
    }
    public class COMFileSystemInputContextClass
    {
        public int recurse { get; set; } = -1;
        public bool preserveLastAccTime { get; set; } = false;
        public bool useLocalTime { get; set; } = true;
    }
    public class COMHttpErrorInputContextClass
    {
        public bool dirTime { get; set; } = false;
        public int iCodepage { get; set; } = 0;
        public string iCheckpoint { get; set; } = @"";
        public string minDateMod { get; set; } = @"";
    }
    public class COMIISBINInputContextClass
    {
    }
    public class COMIISIISInputContextClass
    {
        public int iCodepage { get; set; } = -2;
        public int recurse { get; set; } = 0;
        public string locale { get; set; } = @"DEF";
        public string iCheckpoint { get; set; } = @"";
        public string minDateMod { get; set; } = @"";
    }
    public class COMIISNCSAInputContextClass
    {
        public int iCodepage { get; set; } = -2;
        public int recurse { get; set; } = 0;
        public string iCheckpoint { get; set; } = @"";
        public string minDateMod { get; set; } = @"";
    }
    public class COMIISODBCInputContextClass
    {
    }
    public class COMIISW3CInputContextClass
    {
        public int iCodepage { get; set; } = -2;
        public int recurse { get; set; } = 0;
        public bool dQuotes { get; set; } = false;
        public bool useDirectiveDateTime { get; set; } = false;
        public bool consolidateLogs { get; set; } = false;
        public string iCheckpoint { get; set; } = @"";
        public string minDateMod { get; set; } = @"1990-01-01";
    }
    public class COMNetMonInputContextClass
    {
        public string fMode { get; set; } = @"TCPIP";
        public string binaryFormat { get; set; } = @"ASC";
    }
    public class COMADSInputContextClass
    {
        public string objClass { get; set; } = @"";
        public string username { get; set; } = @"";
        public string password { get; set; } = @"";
        public int recurse { get; set; } = -1;
        public string multiValuedSep { get; set; } = @"|";
        public bool ignoreDSErrors { get; set; } = true;
        public bool parseBinary { get; set; } = false;
        public string binaryFormat { get; set; } = @"HEX";
    }
    public class COMCSVOutputContextClass
    {
        /// <summary>
        /// headers and oDQuotes start as null in this stub, while the engine's CSV output format
        /// defaults both to AUTO.
        /// </summary>
        public object headers { get; set; }
        public object oDQuotes { get; set; }
        public bool tabs { get; set; } = false;
        public string oTsFormat { get; set; } = @"yyyy-MM-dd hh:mm:ss";
        public int oCodepage { get; set; } = 0;
        public int fileMode { get; set; } = 1;
    }
    public class COMIISOutputContextClass
    {
        public int rtp { get; set; } = 10;
        public int oCodepage { get; set; } = 0;
        public int fileMode { get; set; } = 1;
    }
    public class COMNativeOutputContextClass
    {
        public bool headers { get; set; } = true;
        public int rtp { get; set; } = 10;
        public bool spaceCol { get; set; } = true;
        public bool rAlign { get; set; } = false;
        public string colSep { get; set; } = @"' '";
        public bool direct { get; set; } = false;
        public int oCodepage { get; set; } = 0;
        public int fileMode { get; set; } = 1;
    }
    public class COMSQLOutputContextClass
    {
        public string oConnString { get; set; } = @"";
        public string dsn { get; set; } = @"";
        public string server { get; set; } = @".";
        public string driver { get; set; } = @"SQL Server";
        public string database { get; set; } = @"";
        public string username { get; set; } = @"";
        public string password { get; set; } = @"";
        public bool createTable { get; set; } = false;
        public bool clearTable { get; set; } = false;
        public bool fixColNames { get; set; } = true;
        public int maxStrFieldLen { get; set; } = 255;
        public int transactionRowCount { get; set; } = 0;
        public bool ignoreMinWarns { get; set; } = true;
        public bool ignoreIdCols { get; set; } = false;
    }
    public class COMSYSLOGOutputContextClass
    {
        public string conf { get; set; } = @"";
        public string severity { get; set; } = @"info";
        public string facility { get; set; } = @"user";
        public string oTsFormat { get; set; } = @"MMM dp hh:mm:ss";
        public string hostName { get; set; } = @"localhost";
        public string processName { get; set; } = @"LogParser:";
        public string separator { get; set; } = @"'space'";
        public int maxPacketSize { get; set; } = 1024;
        public string protocol { get; set; } = @"UDP";
        public int sourcePort { get; set; } = 0;
        public bool ignoreDspchErrs { get; set; } = false;
        public bool discardOversized { get; set; } = false;
        public int oCodepage { get; set; } = 0;
    }
    public class COMTemplateOutputContextClass
    {
        public string tpl { get; set; } = @"";
        public string tplHeader { get; set; } = @"";
        public string tplFooter { get; set; } = @"";
        public bool noEmptyFile { get; set; } = true;
        public int fileMode { get; set; } = 1;
        public int oCodepage { get; set; } = 0;
    }
    public class COMTSVOutputContextClass
    {
        public string headers { get; set; } = @"AUTO";
        public string oSeparator { get; set; } = @"'tab'";
        public string oTsFormat { get; set; } = @"yyyy-MM-dd hh:mm:ss";
        public int oCodepage { get; set; } = 0;
        public int fileMode { get; set; } = 1;
    }
    public class COMW3COutputContextClass
    {
        public int rtp { get; set; } = 10;
        public int oCodepage { get; set; } = 0;
        public bool oDQuotes { get; set; } = false;
        public string oDirTime { get; set; } = @"";
        public bool encodeDelim { get; set; } = false;
        public int fileMode { get; set; } = 1;
    }
    public class COMXMLOutputContextClass
    {
        /// <summary>
        /// structure starts as null in this stub, while the engine's XML output format defaults it
        /// to 1.
        /// </summary>
        public object structure { get; set; }
        public string rootName { get; set; } = @"ROOT";
        public string rowName { get; set; } = @"ROW";
        public string fieldName { get; set; } = @"FIELD";
        public string xslLink { get; set; } = @"";
        public int schemaType { get; set; } = 1;
        public bool compact { get; set; } = false;
        public bool noEmptyField { get; set; } = false;
        public bool standAlone { get; set; } = true;
        public int fileMode { get; set; } = 1;
        public int oCodepage { get; set; } = -1;
    }
}
