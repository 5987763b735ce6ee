/*
 * Every field is public and static, so any code can read or change it with no locking, and readers
 * see whatever was last assigned. Apart from the read-only colours, only the licence state, the
 * drag-and-drop flag and the DPI start with values; the settings, the icon and the file-id object
 * stay null, and the other flags stay false or zero until assigned.
 */
using System.Drawing;
using fvp3.Data;
using fvp3_id;

namespace fvp3
{
    /// <summary>Process-wide state and the colours the skins share.</summary>
    public static class Globals
    {
        public static LocalSettings LocalSettings;
        public static GlobalSettings GlobalSettings;
        /// <summary>
        /// Starts as Expired until some code assigns another state.
        /// </summary>
        public static LicenseState LicenseStateFvp = LicenseState.Expired;
        public static int TrialDaysLeft;
        public static bool AllowDragAndDrop = true;
        public static bool RichEditHasLoaded;
        public static bool FVP_OPENED_AS_SINGLE_INSTANCE;
        /// <summary>
        /// 96 is the Windows baseline for 100% scaling, and the value stays so until the real
        /// display DPI is assigned.
        /// </summary>
        public static float Dpi = 96f;
        public static Image FVP3_ICON_256_IMAGE;
        /// <summary>
        /// Null until assigned; the FileIdUtil it holds needs InitializePE to run before any
        /// IdentifyFile call.
        /// </summary>
        public static FileIdUtil FvpFileIdUtil;

        /// <summary>
        /// The five greys step by 32 in each channel, from 64 up to 192.
        /// </summary>
        public static readonly Color Grey1 = Color.FromArgb(64, 64, 64);
        public static readonly Color Grey2 = Color.FromArgb(96, 96, 96);
        public static readonly Color Grey3 = Color.FromArgb(128, 128, 128);
        public static readonly Color Grey4 = Color.FromArgb(160, 160, 160);
        public static readonly Color Grey5 = Color.FromArgb(192, 192, 192);
        public static readonly Color Blue1 = Color.FromArgb(13, 71, 161);
        public static readonly Color Blue2 = Color.FromArgb(25, 118, 210);
        public static readonly Color Blue3 = Color.FromArgb(66, 165, 245);
        public static readonly Color Blue4 = Color.FromArgb(144, 202, 249);
        public static readonly Color BlueBackgroundLight = Color.FromArgb(250, 250, 250);
        public static readonly Color BlueSkinButtonMouseOver = Color.FromArgb(229, 243, 255);
        public static readonly Color BlueSkinButtonMouseDown = Color.FromArgb(204, 232, 255);
        public static readonly Color DarkSkinBackground = Color.FromArgb(45, 45, 48);
        public static readonly Color DarkSkinBackgroundDark = Color.FromArgb(30, 30, 30);
        public static readonly Color DarkSkinBlue = Color.FromArgb(0, 122, 204);
        public static readonly Color DarkSkinBlueLight = Color.FromArgb(28, 151, 234);
        public static readonly Color DarkSkinButtonMouseOver = Color.FromArgb(62, 62, 64);
        public static readonly Color DarkSkinButtonMouseDown = Color.FromArgb(80, 80, 84);
        public static readonly Color GreenPrimaryColor = Color.FromArgb(67, 160, 71);
        public static readonly Color GreenAccentColor = Color.FromArgb(102, 187, 106);
        public static readonly Color DarkGreenPrimaryColor = Color.FromArgb(46, 125, 50);
        public static readonly Color DarkGreenAccentColor = Color.FromArgb(56, 142, 60);
    }
}
