/*
 * Stores per-user settings as JSON in two files in one folder under local app data, one for
 * LocalSettings and one for GlobalSettings. The Load methods read a file and fall back to the
 * matching GetDefault method when it is missing or unreadable, writing the defaults at once only
 * when the file is missing. The Save methods create the folder, overwrite the file and report
 * success as a bool. The Transfer methods copy values from the application's Properties settings
 * into these objects, starting from defaults when given null.
 */
using System;
using System.IO;
using Newtonsoft.Json;
using fvp3.Util;
using fvp3.Data;

namespace fvp3.Helper {
    class SettingsHelper {
        /// <summary>
        /// Returns false on any serialization or IO failure instead of throwing; File.CreateText
        /// replaces the previous content.
        /// </summary>
        public static bool SaveLocalSettings(LocalSettings localSettings) {
            String filePath = getDefaultLocalSettingsPath();
            FileUtils.CreateDirectory(getSettingsDirectory());

            try {
                using(StreamWriter writer = File.CreateText(filePath)) {
                    JsonSerializer serializer = new JsonSerializer();
                    serializer.Serialize(writer, localSettings);
                }
            } catch(Exception) {
                return false;
            }

            return true;
        }

        public static LocalSettings LoadLocalSettings() {
            String filePath = getDefaultLocalSettingsPath();
            LocalSettings local = null;
            // A missing file is treated as the first start: defaults are saved right away so later
            // runs take the read path, and the save result is ignored.
            if(!FileUtils.FileExists(filePath)) {
                //first time
                local = GetDefaultLocalSettings();
                _ = SaveLocalSettings(local);
                return local;
            }
            try {
                using(StreamReader reader = File.OpenText(filePath)) {
                    JsonSerializer serializer = new JsonSerializer();
                    local = (LocalSettings)serializer.Deserialize(reader, (typeof(LocalSettings)));
                }
            } catch(Exception e) {
                Console.WriteLine("Error loading local settings: " + e.Message);
            }
            // A file that yields nothing, from a read error or empty content, falls back to
            // defaults with HasShownWelcomeScreen set to true, unlike the missing-file path where
            // it stays false; this fallback is not written to disk.
            if(local == null) {
                local = GetDefaultLocalSettings();
                local.HasShownWelcomeScreen = true;
            }
            return local;
        }

        /// <summary>
        /// Builds a new instance on every call, so callers can change the result without affecting
        /// other copies.
        /// </summary>
        public static LocalSettings GetDefaultLocalSettings() {
            return new LocalSettings() {
                SrcShowSyntaxTree = true,
                SrcShowLineNumbers = true,
                SrcEnableCodeFolding = true,
                SrcShowRuler = true,
                AVOutputDirectory = "",
                SrcEnableWordWrap = false,
                AVVideoOptionIndex = 0,
                AVAudioOptionIndex = 2,
                SrcSyntaxTreeWidth = 140,
                TextEnableSpellCheck = true,
                FileInfoPanelWidth = 240,
                ShowFileInfoPanel = false,
                AVIsMuted = false,
                AVPlayOnOpen = true,
                WindowWidth = 1024,
                WindowHeight = 768,
                WindowX = -1,
                WindowY = -1,
                WindowMaximized = false,
                RibbonMinimized = false,
                HasShownWelcomeScreen = false,
                MssShowFreeNotification = true,
                InitialLicenseSet = false,
                HasShownExpiredMessage = false,
                MssRated = false,
                MssRC = 0,
                MssRateVersion = "",
                PdfViewMode = 0,
                PdfSizeMode = 1,
                PdfLastZoom = 1,
                AutoCheckUpdates = true,
                AVVolume = 128,
                SettingsUpgradeRequired = true,
                ShowMajorVersionUpgrade = true,
                MajorVersionLastReminder = 0,
                Cid = ""
            };
        }

        /// <summary>
        /// Follows SaveLocalSettings: creates the folder, overwrites the file and returns false on
        /// any failure.
        /// </summary>
        public static bool SaveGlobalSettings(GlobalSettings globalSettings) {
            String filePath = getDefaultGlobalSettingsPath();
            FileUtils.CreateDirectory(getSettingsDirectory());

            try {
                using(StreamWriter writer = File.CreateText(filePath)) {
                    JsonSerializer serializer = new JsonSerializer();
                    serializer.Serialize(writer, globalSettings);
                }
            } catch(Exception) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Mirrors LoadLocalSettings, except that the fallback for an unreadable file is the plain
        /// defaults with no flag changed.
        /// </summary>
        public static GlobalSettings LoadGlobalSettings() {
            String filePath = getDefaultGlobalSettingsPath();
            GlobalSettings global = null;
            if(!FileUtils.FileExists(filePath)) {
                //first time
                global = GetDefaultGlobalSettings();
                _ = SaveGlobalSettings(global);
                return global;
            }
            try {
                using(StreamReader reader = File.OpenText(filePath)) {
                    JsonSerializer serializer = new JsonSerializer();
                    global = (GlobalSettings)serializer.Deserialize(reader, (typeof(GlobalSettings)));
                }
            } catch(Exception e) {
                Console.WriteLine("Error loading global settings: " + e.Message);
            }
            if(global == null) {
                global = GetDefaultGlobalSettings();
            }
            return global;
        }

        public static GlobalSettings GetDefaultGlobalSettings() {
            return new GlobalSettings() {
                SingleWindowMode = true,
                Skin = 0,
                Language = 0,
                AutoDetectLanguage = true
            };
        }

        /// <summary>
        /// The folder is the same one that RecentDocumentsHelper builds for its file.
        /// </summary>
        private static String getSettingsDirectory() {
            return FileUtils.GetLocalAppDataFolder() + "\\File Viewer Plus 3";
        }

        private static String getDefaultLocalSettingsPath() {
            return getSettingsDirectory() + "\\lprefs.dat";
        }

        private static String getDefaultGlobalSettingsPath() {
            return getSettingsDirectory() + "\\gprefs.dat";
        }

        /// <summary>
        /// Checked before LoadLocalSettings, this tells a first start apart, since that method
        /// writes the file when it is missing.
        /// </summary>
        public static bool LocalSettingsFileExists() {
            return FileUtils.FileExists(getDefaultLocalSettingsPath());
        }

        /// <summary>
        /// Copies the four global values from Properties.Global into the given object and returns
        /// it. An exception ends the copy silently, leaving the fields not yet copied as they were.
        /// </summary>
        public static GlobalSettings TransferGlobalDotNetSettings(GlobalSettings globalSettings) {
            if(globalSettings == null) {
                globalSettings = GetDefaultGlobalSettings();
            }
            
            try {
                globalSettings.SingleWindowMode = Properties.Global.Default.SingleWindowMode;
                globalSettings.Skin = Properties.Global.Default.Skin;
                globalSettings.Language = Properties.Global.Default.Language;
                globalSettings.AutoDetectLanguage = Properties.Global.Default.AutoDetectLanguage;
            } catch(Exception) {
                //oh well
            }

            return globalSettings;
        }

        /// <summary>
        /// Copies local values from Properties.Settings field by field in the order listed; if a
        /// read throws, fields already copied keep their new values and the rest keep their old or
        /// default ones. WindowMaximized and RibbonMinimized are not copied, so they keep their
        /// existing values.
        /// </summary>
        public static LocalSettings TransferLocalDotNetSettings(LocalSettings l) {
            if(l == null) {
                l = GetDefaultLocalSettings();
            }

            try {
                l.SrcShowSyntaxTree = Properties.Settings.Default.SrcShowSyntaxTree;
                l.SrcShowLineNumbers = Properties.Settings.Default.SrcShowLineNumbers;
                l.SrcEnableCodeFolding = Properties.Settings.Default.SrcEnableCodeFolding;
                l.SrcShowRuler = Properties.Settings.Default.SrcShowRuler;
                l.AVOutputDirectory = Properties.Settings.Default.AVOutputDirectory;
                l.SrcEnableWordWrap = Properties.Settings.Default.SrcEnableWordWrap;
                l.AVVideoOptionIndex = Properties.Settings.Default.AVVideoOptionIndex;
                l.AVAudioOptionIndex = Properties.Settings.Default.AVAudioOptionIndex;
                l.SrcSyntaxTreeWidth = Properties.Settings.Default.SrcSyntaxTreeWidth;
                l.TextEnableSpellCheck = Properties.Settings.Default.TextEnableSpellCheck;
                l.FileInfoPanelWidth = Properties.Settings.Default.FileInfoPanelWidth;
                l.ShowFileInfoPanel = Properties.Settings.Default.ShowFileInfoPanel;
                l.AVIsMuted = Properties.Settings.Default.AVIsMuted;
                l.AVPlayOnOpen = Properties.Settings.Default.AVPlayOnOpen;
                l.WindowWidth = Properties.Settings.Default.WindowWidth;
                l.WindowHeight = Properties.Settings.Default.WindowHeight;
                l.WindowX = Properties.Settings.Default.WindowX;
                l.WindowY = Properties.Settings.Default.WindowY;
                l.HasShownWelcomeScreen = Properties.Settings.Default.HasShownWelcomeScreen;
                l.MssShowFreeNotification = Properties.Settings.Default.MssShowFreeNotification;
                l.InitialLicenseSet = Properties.Settings.Default.InitialLicenseSet;
                l.HasShownExpiredMessage = Properties.Settings.Default.HasShownExpiredMessage;
                l.MssRated = Properties.Settings.Default.MssRated;
                l.MssRC = Properties.Settings.Default.MssRC;
                l.MssRateVersion = Properties.Settings.Default.MssRateVersion;
                l.PdfViewMode = Properties.Settings.Default.PdfViewMode;
                l.PdfSizeMode = Properties.Settings.Default.PdfSizeMode;
                l.PdfLastZoom = Properties.Settings.Default.PdfLastZoom;
                l.AutoCheckUpdates = Properties.Settings.Default.AutoCheckUpdates;
                l.AVVolume = Properties.Settings.Default.AVVolume;
                l.SettingsUpgradeRequired = Properties.Settings.Default.SettingsUpgradeRequired;
                l.ShowMajorVersionUpgrade = Properties.Settings.Default.ShowMajorVersionUpgrade;
                l.MajorVersionLastReminder = Properties.Settings.Default.MajorVersionLastReminder;
                l.Cid = Properties.Settings.Default.Cid;
            } catch(Exception) {
                //oh well
            }

            return l;
        }
    }
}
