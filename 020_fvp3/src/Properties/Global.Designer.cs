namespace fvp3.Properties {
    internal sealed partial class Global : global::System.Configuration.ApplicationSettingsBase {
        private static Global defaultInstance = ((Global)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Global())));

        public static Global Default {
            get { return defaultInstance; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool SettingsUpgradeRequired32 {
            get { return ((bool)(this["SettingsUpgradeRequired32"])); }
            set { this["SettingsUpgradeRequired32"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool SingleWindowMode {
            get { return ((bool)(this["SingleWindowMode"])); }
            set { this["SingleWindowMode"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("0")]
        public int Skin {
            get { return ((int)(this["Skin"])); }
            set { this["Skin"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("0")]
        public int Language {
            get { return ((int)(this["Language"])); }
            set { this["Language"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool AutoDetectLanguage {
            get { return ((bool)(this["AutoDetectLanguage"])); }
            set { this["AutoDetectLanguage"] = value; }
        }
    }
}
