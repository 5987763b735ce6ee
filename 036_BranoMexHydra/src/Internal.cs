using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Threading;
using BranoMex.Hydra.CrossPlatform;
using BranoMex.Hydra.Unmanaged;

namespace BranoMex.Hydra.Internal
{
    /// <summary>
    /// Licence provider of ModuleManager: a licence is granted only for a key saved in the
    /// application's licence context (compiled licences); without one, validation fails.
    /// </summary>
    internal class ROLicenseProvider : LicenseProvider
    {
        public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
        {
            string key = context == null ? null : context.GetSavedLicenseKey(type, null);
            if (string.IsNullOrEmpty(key))
            {
                if (allowExceptions) throw new LicenseException(type, instance, "No licence for " + type.Name);
                return null;
            }
            return new ROLicense(key);
        }

        private sealed class ROLicense : License
        {
            private readonly string key;
            public ROLicense(string key) { this.key = key; }
            public override string LicenseKey { get { return key; } }
            public override void Dispose() { }
        }
    }

    /// <summary>Numbers plug-in instances.</summary>
    internal static class PluginServices
    {
        private static int lastId;

        public static int GetNextID() { return Interlocked.Increment(ref lastId); }
    }
}
