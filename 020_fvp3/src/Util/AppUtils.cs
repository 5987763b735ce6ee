/*
 * Static helpers for the desktop program: the assembly version string, conversion of pixel values
 * between 96 DPI and the current DPI, checks that keep a window on a visible screen, mapping of a
 * language code to a culture, and one-time setup of multicore JIT profiles. The only shared state
 * is the flag in MulticoreJitUtils.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace fvp3.Util
{
    public static class AppUtils
    {
        public static string GetAppVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }
    }

    /// <summary>Scales pixel values between 96 DPI and Globals.Dpi.</summary>
    public static class DpiUtils
    {
        /// <summary>
        /// At 144 DPI, 100 becomes 150, and GetNonScaledDpiValue turns 150 back into 100;
        /// Math.Round rounds halves to the nearest even number.
        /// </summary>
        public static int GetScaledDpiValue(int value) { return (int)Math.Round(value * Globals.Dpi / 96f); }

        public static int GetNonScaledDpiValue(int value) { return (int)Math.Round(value * 96f / Globals.Dpi); }
    }

    public static class WindowUtils
    {
        /// <summary>True when the whole window rectangle lies on one screen.</summary>
        public static bool AreSafeWindowDimensions(int width, int height, int x, int y)
        {
            if (width <= 0 || height <= 0) return false;
            var rect = new Rectangle(x, y, width, height);
            foreach (Screen s in Screen.AllScreens)
            {
                // The whole rectangle must fit inside a single screen's working area, so a window
                // spanning two monitors returns false even when all of it is visible.
                if (s.WorkingArea.Contains(rect)) return true;
            }
            return false;
        }

        /// <summary>The given size, shrunk to fit the primary screen, centred on it.</summary>
        public static Tuple<Point, Size> GetSafeDpiScaledWindowSize(int width, int height)
        {
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            var size = new Size(Math.Min(width, area.Width), Math.Min(height, area.Height));
            // On a 1920x1040 working area at (0,0), a 2000x800 request becomes 1920x800 placed at
            // (0,120); the size is only clamped here, never scaled.
            var location = new Point(area.X + (area.Width - size.Width) / 2, area.Y + (area.Height - size.Height) / 2);
            return Tuple.Create(location, size);
        }
    }

    public class FvpLanguage
    {
        public FvpSupportedLanguage Language;
        public string Culture;
    }

    public static class CultureUtils
    {
        private static readonly string[] cultures = { "en-US", "de-DE", "fr-FR", "es-ES", "it-IT", "cs-CZ", "pl-PL", "ja-JP" };

        public static FvpLanguage GetLanguageForCode(int code)
        {
            // Any code outside the table falls back to 0, which is en-US.
            if (code < 0 || code >= cultures.Length) code = 0;
            // The same index is cast to FvpSupportedLanguage, so the array order must follow the
            // enum's numeric values.
            return new FvpLanguage { Language = (FvpSupportedLanguage)code, Culture = cultures[code] };
        }

        public static string GetCurrentCultureCode() { return CultureInfo.CurrentUICulture.Name; }

        public static string GetDateString(DateTime dateTime, string format)
        {
            // Formats with CurrentCulture, which can differ from the CurrentUICulture that
            // GetCurrentCultureCode reports.
            return dateTime.ToString(format, CultureInfo.CurrentCulture);
        }
    }

    public static class MulticoreJitUtils
    {
        private static bool rootSet;

        /// <summary>Starts a JIT profile named after the job; failures are ignored.</summary>
        public static void StartProfile(string name)
        {
            try
            {
                // The root is set once per process and must be set before StartProfile. If setting
                // it throws, the flag stays false and the next call tries again.
                if (!rootSet)
                {
                    string dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "fvp3-jit");
                    FileUtils.CreateDirectory(dir);
                    System.Runtime.ProfileOptimization.SetProfileRoot(dir);
                    rootSet = true;
                }
                System.Runtime.ProfileOptimization.StartProfile(name + ".profile");
            }
            catch (Exception) { }
        }
    }
}
