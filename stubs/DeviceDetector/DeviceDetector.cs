// Stands in for DeviceDetector.NET (namespace DeviceDetectorNET), used by 007's
// W3CLogFormatEnhanced to describe user agents. A few regular expressions recognise bots, the
// common browsers and operating systems, and mobile against desktop devices.
using System;
using System.Text.RegularExpressions;
using DeviceDetectorNET.Results;
using DeviceDetectorNET.Results.Client;

namespace DeviceDetectorNET
{
    public class DeviceDetector
    {
        private static readonly Regex Bot = new Regex(@"bot|crawl|spider|slurp", RegexOptions.IgnoreCase);
        private static readonly Regex Browser = new Regex(@"(Edg|OPR|Firefox|Chrome|Version(?=/[\d.]+ .*Safari)|MSIE)[/ ]([\d.]+)");
        private static readonly Regex Os = new Regex(@"(Windows NT|Android|iPhone OS|Mac OS X|Linux)[ ]?([\d._]*)");
        private string _ua;
        private bool _parsed;

        public DeviceDetector(string userAgent) { _ua = userAgent; }
        /// <summary>
        /// Ignored here, so versions come back with every part the user agent gives, whereas
        /// DeviceDetector.NET cuts them to the set number of parts.
        /// </summary>
        public static void SetVersionTruncation(int truncation) { }
        public void SetCache(Cache.DictionaryCache cache) { }
        public void SetRegexEngine(RegexEngine.MSRegexCompiledEngine engine) { }
        public void SetUserAgent(string userAgent) { _ua = userAgent; _parsed = false; }
        public void Parse() { _parsed = _ua != null; }
        public bool IsParsed() => _parsed;
        public bool IsBot() => Bot.IsMatch(_ua ?? "");

        public ParseResult<BotMatchResult> GetBot()
        {
            var m = Regex.Match(_ua ?? "", @"[\w-]*(bot|crawler|spider|slurp)[\w-]*", RegexOptions.IgnoreCase);
            return new ParseResult<BotMatchResult>(m.Success ? new BotMatchResult { Name = m.Value } : null);
        }

        public ParseResult<ClientMatchResult> GetClient()
        {
            var m = Browser.Match(_ua ?? "");
            if (!m.Success) return new ParseResult<ClientMatchResult>(null);
            var name = m.Groups[1].Value;
            name = name == "Edg" ? "Microsoft Edge" : name == "OPR" ? "Opera" : name == "Version" ? "Safari" : name == "MSIE" ? "Internet Explorer" : name;
            return new ParseResult<ClientMatchResult>(new ClientMatchResult { Type = "browser", Name = name, Version = m.Groups[2].Value });
        }

        public ParseResult<OsMatchResult> GetOs()
        {
            var m = Os.Match(_ua ?? "");
            if (!m.Success) return new ParseResult<OsMatchResult>(null);
            var name = m.Groups[1].Value == "Windows NT" ? "Windows" : m.Groups[1].Value == "iPhone OS" ? "iOS" : m.Groups[1].Value;
            return new ParseResult<OsMatchResult>(new OsMatchResult { Name = name, Version = m.Groups[2].Value.Replace('_', '.') });
        }

        /// <summary>
        /// Only "smartphone" or "desktop" can come back here, while DeviceDetector.NET also names
        /// tablets, televisions, consoles and other device types.
        /// </summary>
        public string GetDeviceName() => _ua == null ? null : Regex.IsMatch(_ua, "Mobile|iPhone|Android") ? "smartphone" : "desktop";
        public string GetBrandName() => _ua == null ? null : _ua.Contains("iPhone") || _ua.Contains("Macintosh") ? "Apple" : null;
        public string GetModel() => _ua != null && _ua.Contains("iPhone") ? "iPhone" : null;
    }
}

namespace DeviceDetectorNET.Cache { public class DictionaryCache { } }
namespace DeviceDetectorNET.RegexEngine { public class MSRegexCompiledEngine { } }

namespace DeviceDetectorNET.Results
{
    public class ParseResult<T> where T : class
    {
        public ParseResult(T match) { Match = match; }
        public T Match { get; }
        public bool Success => Match != null;
        public override string ToString() => Match?.ToString() ?? "";
    }

    public class OsMatchResult
    {
        public string Name { get; set; }
        public string Version { get; set; }
        public override string ToString() => $"Name: {Name};\r\n Version: {Version};";
    }

    public class BotMatchResult
    {
        public string Name { get; set; }
        public override string ToString() => Name;
    }
}

namespace DeviceDetectorNET.Results.Client
{
    public class ClientMatchResult
    {
        public string Type { get; set; }
        public string Name { get; set; }
        public string Version { get; set; }
        public override string ToString() => $"Type: {Type};\r\n Name: {Name};\r\n Version: {Version};";
    }
}
