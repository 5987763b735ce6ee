/*
 * Holds the dialogs' user-scoped values in the .NET application settings store. Each property
 * reads and writes its value by name and falls back to the attribute's default until a value has
 * been saved.
 */
using System.Configuration;

namespace FormModeler_Dotnet.Properties
{
    /// <summary>User settings of the dialogs; the sizes are combo indices (defaults as SettingForm's trial values).</summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// A single synchronized, thread-safe wrapper is shared by every caller. Changes persist
        /// only once Save is called on it.
        /// </summary>
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting, DefaultSettingValue("300")]
        public string FlattieLength { get => (string)this["FlattieLength"]; set => this["FlattieLength"] = value; }

        [UserScopedSetting, DefaultSettingValue("8")]
        public int EuroWidth { get => (int)this["EuroWidth"]; set => this["EuroWidth"] = value; }

        [UserScopedSetting, DefaultSettingValue("2")]
        public int EuroHeight { get => (int)this["EuroHeight"]; set => this["EuroHeight"] = value; }

        [UserScopedSetting, DefaultSettingValue("2")]
        public int OutcornerHeight { get => (int)this["OutcornerHeight"]; set => this["OutcornerHeight"] = value; }

        [UserScopedSetting, DefaultSettingValue("2")]
        public int IncornerHeight { get => (int)this["IncornerHeight"]; set => this["IncornerHeight"] = value; }

        [UserScopedSetting, DefaultSettingValue("0")]
        public int IncornerWidth { get => (int)this["IncornerWidth"]; set => this["IncornerWidth"] = value; }

        [UserScopedSetting, DefaultSettingValue("0")]
        public int IncornerDepth { get => (int)this["IncornerDepth"]; set => this["IncornerDepth"] = value; }

        /// <summary>
        /// Nine "1" entries joined by "!brbr!"; UsingHeight's default holds three.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("1!brbr!1!brbr!1!brbr!1!brbr!1!brbr!1!brbr!1!brbr!1!brbr!1")]
        public string UsingWidth { get => (string)this["UsingWidth"]; set => this["UsingWidth"] = value; }

        [UserScopedSetting, DefaultSettingValue("1!brbr!1!brbr!1")]
        public string UsingHeight { get => (string)this["UsingHeight"]; set => this["UsingHeight"] = value; }
    }
}
