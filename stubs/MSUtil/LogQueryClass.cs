// Stands in for Interop.MSUtil.LogQueryClass (the log-query COM engine's query object). The engine is
// not rebuilt here: running a query reports that the engine's class is not registered, as on a
// machine without it.
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace MSUtil
{
    public class LogQueryClass
    {
        const int REGDB_E_CLASSNOTREG = unchecked((int)0x80040154);
        public int lastError { get; private set; }
        public int inputUnitsProcessed { get; private set; }
        public int outputUnitsProcessed { get; private set; }
        public List<string> errorMessages { get; } = new List<string>();
        public int versionMaj => 0;
        public int versionMin => 0;

        public object Execute(string szQuery, object pObjectInputContext = null)
        {
            throw new COMException("The log-query engine is not installed on this machine.", REGDB_E_CLASSNOTREG);
        }

        public bool ExecuteBatch(string szQuery, object pObjectInputContext = null, object pObjectOutputContext = null)
        {
            throw new COMException("The log-query engine is not installed on this machine.", REGDB_E_CLASSNOTREG);
        }
    }
}
