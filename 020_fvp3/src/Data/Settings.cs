/*
 * Two plain property bags, one for per-user and one for machine-wide preferences, with no
 * defaults, checks or logic. A new instance has every flag false, every number zero and every
 * string null. Ranges, fallbacks and meanings are left to the code that reads and writes them.
 */
namespace fvp3.Data
{
    /// <summary>Per-user settings, saved as JSON (lprefs.dat).</summary>
    public class LocalSettings
    {
        /// <summary>
        /// Every member is an independent auto-property. The name prefixes only group them; the
        /// class keeps no link between them.
        /// </summary>
        public bool SrcShowSyntaxTree { get; set; }
        public bool SrcShowLineNumbers { get; set; }
        public bool SrcEnableCodeFolding { get; set; }
        public bool SrcShowRuler { get; set; }
        public string AVOutputDirectory { get; set; }
        public bool SrcEnableWordWrap { get; set; }
        public int AVVideoOptionIndex { get; set; }
        public int AVAudioOptionIndex { get; set; }
        public int SrcSyntaxTreeWidth { get; set; }
        public bool TextEnableSpellCheck { get; set; }
        public int FileInfoPanelWidth { get; set; }
        public bool ShowFileInfoPanel { get; set; }
        public bool AVIsMuted { get; set; }
        public bool AVPlayOnOpen { get; set; }
        public int WindowWidth { get; set; }
        public int WindowHeight { get; set; }
        public int WindowX { get; set; }
        public int WindowY { get; set; }
        public bool WindowMaximized { get; set; }
        public bool RibbonMinimized { get; set; }
        public bool HasShownWelcomeScreen { get; set; }
        public bool MssShowFreeNotification { get; set; }
        public bool InitialLicenseSet { get; set; }
        public bool HasShownExpiredMessage { get; set; }
        public bool MssRated { get; set; }
        public int MssRC { get; set; }
        public string MssRateVersion { get; set; }
        public int PdfViewMode { get; set; }
        public int PdfSizeMode { get; set; }
        public float PdfLastZoom { get; set; }
        public bool AutoCheckUpdates { get; set; }
        public int AVVolume { get; set; }
        public bool SettingsUpgradeRequired { get; set; }
        public bool ShowMajorVersionUpgrade { get; set; }
        public long MajorVersionLastReminder { get; set; }
        public string Cid { get; set; }
    }

    /// <summary>Machine-wide settings, saved as JSON (gprefs.dat).</summary>
    public class GlobalSettings
    {
        /// <summary>
        /// Skin and Language are bare ints; nothing here maps them to skins or languages or checks
        /// their range.
        /// </summary>
        public bool SingleWindowMode { get; set; }
        public int Skin { get; set; }
        public int Language { get; set; }
        public bool AutoDetectLanguage { get; set; }
    }
}
