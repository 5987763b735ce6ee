// Stands in for System.Management.Automation (Windows PowerShell 5.1's hosting API: runspaces, pipelines,
// PSObject). PowerShell is not available under Mono, so opening a runspace reports that.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace System.Management.Automation
{
    public class PSObject
    {
        public PSObject(object obj) { BaseObject = obj; }
        public object BaseObject { get; }
        public override string ToString() => Convert.ToString(BaseObject);
    }
}

namespace System.Management.Automation.Runspaces
{
    public static class RunspaceFactory
    {
        public static Runspace CreateRunspace() => new Runspace();
    }

    public class Runspace : IDisposable
    {
        /// <summary>
        /// Always throws here, whereas a real Runspace opens a PowerShell session that its
        /// pipelines then run in.
        /// </summary>
        public void Open() { throw new PlatformNotSupportedException("Windows PowerShell is not available on this machine."); }
        public void Close() { }
        public Pipeline CreatePipeline() => new Pipeline();
        public void Dispose() { }
    }

    public class CommandCollection : List<string>
    {
        public void AddScript(string scriptContents) { Add(scriptContents); }
    }

    public class PipelineReader : List<object>
    {
        public Collection<object> ReadToEnd() { var all = new Collection<object>(ToArray()); Clear(); return all; }
    }

    public class Pipeline
    {
        public CommandCollection Commands { get; } = new CommandCollection();
        public PipelineReader Error { get; } = new PipelineReader();
        public Collection<PSObject> Invoke() { throw new PlatformNotSupportedException("Windows PowerShell is not available on this machine."); }
    }
}
