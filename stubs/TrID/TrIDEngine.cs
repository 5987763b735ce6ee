// Stand-in for the TrID pattern engine (file identification by definitions). Only the members fvp3
// calls; no engine: analysis finds no match.
using System.Collections.Generic;

namespace TrIDEngine.TrIDEngine
{
    public class ExtraInfo { public string Tag { get; set; } }

    public class Result { public ExtraInfo ExtraInfo { get; } = new ExtraInfo(); }

    public class PatternEngine
    {
        public void LoadDefinition(string path) { }
        public void SubmitFile(string path) { }
        public bool IsBinary() { return true; }
        public void Analyze() { }
        public List<Result> GetResultsData(int count) { return new List<Result>(); }
    }
}
