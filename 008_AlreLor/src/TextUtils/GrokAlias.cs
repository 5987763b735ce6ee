namespace AlreLor.TextUtils
{
    /// <summary>A named pattern from a *.grokpatterns or *.regexpatterns file, e.g. INT = [+-]?\d+.</summary>
    public class GrokAlias
    {
        public string Name { get; set; }
        public string RegexPattern { get; set; }
        /// <summary>True for aliases read from grok files; only those are expanded in %{NAME} placeholders.</summary>
        public bool IsGrokAlias { get; set; }

        public override string ToString() => Name + " " + RegexPattern;
    }
}
