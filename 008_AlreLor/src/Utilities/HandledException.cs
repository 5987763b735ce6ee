using System;

namespace AlreLor.Utilities
{
    /// <summary>An exception already reported to the user; handlers do not report it again.</summary>
    public class HandledException : Exception
    {
        public HandledException(string message, Exception inner = null) : base(message, inner) { }
    }
}
