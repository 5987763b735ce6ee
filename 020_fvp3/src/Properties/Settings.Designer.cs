namespace fvp3.Properties {
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default {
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
        public bool SettingsUpgradeRequired {
            get { return ((bool)(this["SettingsUpgradeRequired"])); }
            set { this["SettingsUpgradeRequired"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool SrcShowSyntaxTree {
            get { return ((bool)(this["SrcShowSyntaxTree"])); }
            set { this["SrcShowSyntaxTree"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool SrcShowLineNumbers {
            get { return ((bool)(this["SrcShowLineNumbers"])); }
            set { this["SrcShowLineNumbers"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool SrcEnableCodeFolding {
            get { return ((bool)(this["SrcEnableCodeFolding"])); }
            set { this["SrcEnableCodeFolding"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool SrcShowRuler {
            get { return ((bool)(this["SrcShowRuler"])); }
            set { this["SrcShowRuler"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("")]
        public string AVOutputDirectory {
            get { return ((string)(this["AVOutputDirectory"])); }
            set { this["AVOutputDirectory"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool SrcEnableWordWrap {
            get { return ((bool)(this["SrcEnableWordWrap"])); }
            set { this["SrcEnableWordWrap"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("0")]
        public int AVVideoOptionIndex {
            get { return ((int)(this["AVVideoOptionIndex"])); }
            set { this["AVVideoOptionIndex"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("2")]
        public int AVAudioOptionIndex {
            get { return ((int)(this["AVAudioOptionIndex"])); }
            set { this["AVAudioOptionIndex"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("140")]
        public int SrcSyntaxTreeWidth {
            get { return ((int)(this["SrcSyntaxTreeWidth"])); }
            set { this["SrcSyntaxTreeWidth"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool TextEnableSpellCheck {
            get { return ((bool)(this["TextEnableSpellCheck"])); }
            set { this["TextEnableSpellCheck"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("240")]
        public int FileInfoPanelWidth {
            get { return ((int)(this["FileInfoPanelWidth"])); }
            set { this["FileInfoPanelWidth"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool ShowFileInfoPanel {
            get { return ((bool)(this["ShowFileInfoPanel"])); }
            set { this["ShowFileInfoPanel"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool AVIsMuted {
            get { return ((bool)(this["AVIsMuted"])); }
            set { this["AVIsMuted"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool AVPlayOnOpen {
            get { return ((bool)(this["AVPlayOnOpen"])); }
            set { this["AVPlayOnOpen"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("1024")]
        public int WindowWidth {
            get { return ((int)(this["WindowWidth"])); }
            set { this["WindowWidth"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("768")]
        public int WindowHeight {
            get { return ((int)(this["WindowHeight"])); }
            set { this["WindowHeight"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("-1")]
        public int WindowX {
            get { return ((int)(this["WindowX"])); }
            set { this["WindowX"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("-1")]
        public int WindowY {
            get { return ((int)(this["WindowY"])); }
            set { this["WindowY"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool HasShownWelcomeScreen {
            get { return ((bool)(this["HasShownWelcomeScreen"])); }
            set { this["HasShownWelcomeScreen"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool MssShowFreeNotification {
            get { return ((bool)(this["MssShowFreeNotification"])); }
            set { this["MssShowFreeNotification"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool InitialLicenseSet {
            get { return ((bool)(this["InitialLicenseSet"])); }
            set { this["InitialLicenseSet"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool HasShownExpiredMessage {
            get { return ((bool)(this["HasShownExpiredMessage"])); }
            set { this["HasShownExpiredMessage"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool MssRated {
            get { return ((bool)(this["MssRated"])); }
            set { this["MssRated"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("0")]
        public int MssRC {
            get { return ((int)(this["MssRC"])); }
            set { this["MssRC"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("")]
        public string MssRateVersion {
            get { return ((string)(this["MssRateVersion"])); }
            set { this["MssRateVersion"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("0")]
        public int PdfViewMode {
            get { return ((int)(this["PdfViewMode"])); }
            set { this["PdfViewMode"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("1")]
        public int PdfSizeMode {
            get { return ((int)(this["PdfSizeMode"])); }
            set { this["PdfSizeMode"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("1")]
        public float PdfLastZoom {
            get { return ((float)(this["PdfLastZoom"])); }
            set { this["PdfLastZoom"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool AutoCheckUpdates {
            get { return ((bool)(this["AutoCheckUpdates"])); }
            set { this["AutoCheckUpdates"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("128")]
        public int AVVolume {
            get { return ((int)(this["AVVolume"])); }
            set { this["AVVolume"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("True")]
        public bool ShowMajorVersionUpgrade {
            get { return ((bool)(this["ShowMajorVersionUpgrade"])); }
            set { this["ShowMajorVersionUpgrade"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("0")]
        public long MajorVersionLastReminder {
            get { return ((long)(this["MajorVersionLastReminder"])); }
            set { this["MajorVersionLastReminder"] = value; }
        }

        [global::System.Configuration.UserScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("")]
        public string Cid {
            get { return ((string)(this["Cid"])); }
            set { this["Cid"] = value; }
        }

        [global::System.Configuration.ApplicationScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("http://127.0.0.1:47311/rd/fvp3/reg/")]
        public string LicenseServerUrl {
            get { return ((string)(this["LicenseServerUrl"])); }
        }

        [global::System.Configuration.ApplicationScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("http://127.0.0.1:47311/rd/fvp3/update.php")]
        public string UpdateFeedUrl {
            get { return ((string)(this["UpdateFeedUrl"])); }
        }

        [global::System.Configuration.ApplicationScopedSetting()]
        [global::System.Configuration.DefaultSettingValue("http://127.0.0.1:47311/rd/fvp3/ga.php")]
        public string AnalyticsUrl {
            get { return ((string)(this["AnalyticsUrl"])); }
        }
    }
}
