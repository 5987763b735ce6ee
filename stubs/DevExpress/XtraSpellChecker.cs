// Stand-in for DevExpress.XtraSpellChecker.Native (text-controller registry of the spell checker): maps a
// control type to the adapter class that reads and selects its text, and makes that adapter for a control.
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace DevExpress.XtraSpellChecker.Native
{
    /// <summary>Reads and selects the text of one edit control.</summary>
    public interface ISpellCheckTextController
    {
        string Text { get; set; }
        int SelectionStart { get; set; }
        int SelectionLength { get; set; }
    }

    public abstract partial class SpellCheckTextControllersManagerBase<T> where T : class
    {
        readonly Dictionary<Type, Type> controllers = new Dictionary<Type, Type>();
        protected SpellCheckTextControllersManagerBase() { RegisterDefaults(); }
        protected abstract void RegisterDefaults();
        public void RegisterClass(Type editControlType, Type controllerType) { controllers[editControlType] = controllerType; }

        /// <summary>The adapter for the control, from the registration of its type or nearest base type; null if none.</summary>
        public ISpellCheckTextController GetSpellCheckTextController(T editControl)
        {
            if (editControl == null) return null;
            var t = FindControllerType(editControl.GetType());
            return t == null ? null : (ISpellCheckTextController)Activator.CreateInstance(t, editControl);
        }

        Type FindControllerType(Type type)
        {
            for (var t = type; t != null; t = t.BaseType)
                if (controllers.TryGetValue(t, out var c)) return c;
            return null;
        }
    }

    public partial class SimpleTextBoxTextController : ISpellCheckTextController
    {
        public SimpleTextBoxTextController(TextBoxBase textBox) { TextBox = textBox; }
        public TextBoxBase TextBox { get; }
        public string Text { get { return TextBox.Text; } set { TextBox.Text = value; } }
        public int SelectionStart { get { return TextBox.SelectionStart; } set { TextBox.SelectionStart = value; } }
        public int SelectionLength { get { return TextBox.SelectionLength; } set { TextBox.SelectionLength = value; } }
    }

    public partial class RichTextBoxTextController : SimpleTextBoxTextController
    {
        public RichTextBoxTextController(RichTextBox richTextBox) : base(richTextBox) { }
    }

    public partial class SimpleTextEditTextController : ISpellCheckTextController
    {
        public SimpleTextEditTextController(TextEdit textEdit) { TextEdit = textEdit; }
        public TextEdit TextEdit { get; }
        public string Text { get { return TextEdit.Text; } set { TextEdit.Text = value; } }
        public int SelectionStart { get { return TextEdit.SelectionStart; } set { TextEdit.SelectionStart = value; } }
        public int SelectionLength { get { return TextEdit.SelectionLength; } set { TextEdit.SelectionLength = value; } }
    }
}
