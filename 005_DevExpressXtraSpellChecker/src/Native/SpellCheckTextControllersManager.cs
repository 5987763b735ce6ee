/*
 * Maps WinForms and XtraEditors control types to the text controller types used for spell
 * checking, and exposes one shared instance.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace DevExpress.XtraSpellChecker.Native {
    public class SpellCheckTextControllersManager : SpellCheckTextControllersManagerBase<Control> {
        /// <summary>
        /// The static constructor sets Default before its first read; the private setter keeps
        /// other classes from replacing it.
        /// </summary>
        static SpellCheckTextControllersManager() { Default = new SpellCheckTextControllersManager(); }
        public static SpellCheckTextControllersManager Default { get; private set; }
        protected override void RegisterDefaults() {
            RegisterClass(typeof(TextBox), typeof(SimpleTextBoxTextController));
            // TextEdit and MemoEdit share one controller type.
            RegisterClass(typeof(TextEdit), typeof(SimpleTextEditTextController));
            RegisterClass(typeof(MemoEdit), typeof(SimpleTextEditTextController));
            RegisterClass(typeof(RichTextBox), typeof(RichTextBoxTextController));
        }
    }
}
