/*
 * Exposes two fixed skin entries, each returned as a two-element string array.
 */
using DevExpress.Skins;

namespace DevExpress.UserSkins {
    public class fvp3skins {
        public fvp3skins() { }
        public string[] SkinInfo1 {
            // Each read builds a new array, so changes by callers never reach later reads.
            get { return new string[] { "FVP3 Blue", "fvp3 blue." }; }
        }
        public string[] SkinInfo2 {
            get { return new string[] { "FVP3 Dark", "fvp3 dark." }; }
        }
    }
}
