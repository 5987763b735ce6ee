// Stand-in for DevExpress.XtraWizard (wizard control and its pages): a panel that shows one page at a
// time with Back/Next/Finish buttons, the page's texts as plain labels above it, and raises the page-changing
// and finish events.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraWizard
{
    public enum Direction { Forward, Backward }

    public partial class BaseWizardPage : Panel
    {
        /// <summary>
        /// Kept only: Back stays enabled on every page, where DevExpress disables it when AllowBack
        /// is false.
        /// </summary>
        public bool AllowBack { get; set; } = true;
        /// <summary>
        /// Kept only: this stub has no Cancel button at all, unlike the DevExpress wizard.
        /// </summary>
        public bool AllowCancel { get; set; } = true;
        /// <summary>The text shown under the page's title.</summary>
        internal virtual string PageText { get { return ""; } }
        protected void ShowTexts() { (Parent as WizardControl)?.ShowTexts(); }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); ShowTexts(); }
    }
    public partial class WizardPage : BaseWizardPage
    {
        string description = "";
        public string DescriptionText { get { return description; } set { description = value; ShowTexts(); } }
        internal override string PageText { get { return description; } }
    }
    public partial class WelcomeWizardPage : BaseWizardPage
    {
        string introduction = "";
        public string IntroductionText { get { return introduction; } set { introduction = value; ShowTexts(); } }
        internal override string PageText { get { return introduction; } }
    }
    public partial class CompletionWizardPage : BaseWizardPage
    {
        string finish = "", proceed = "";
        public string FinishText { get { return finish; } set { finish = value; ShowTexts(); } }
        public string ProceedText { get { return proceed; } set { proceed = value; ShowTexts(); } }
        internal override string PageText { get { return finish + Environment.NewLine + Environment.NewLine + proceed; } }
    }

    public partial class WizardPageChangingEventArgs : CancelEventArgs
    {
        public WizardPageChangingEventArgs(BaseWizardPage prevPage, BaseWizardPage page, Direction direction) { PrevPage = prevPage; Page = page; Direction = direction; }
        public BaseWizardPage PrevPage { get; }
        public BaseWizardPage Page { get; set; }
        public Direction Direction { get; }
    }
    public delegate void WizardPageChangingEventHandler(object sender, WizardPageChangingEventArgs e);

    public partial class WizardPageCollection : List<BaseWizardPage>
    {
        public void AddRange(params BaseWizardPage[] pages) { base.AddRange(pages); }
    }

    public partial class WizardControl : Panel, ISupportInitialize
    {
        /// <summary>
        /// Only Back and Next buttons are built; the DevExpress wizard also has Cancel and Help
        /// buttons.
        /// </summary>
        readonly Button back = new Button { Text = "< Back", Dock = DockStyle.Right };
        readonly Button next = new Button { Text = "Next >", Dock = DockStyle.Right };
        readonly Label title = new Label { Dock = DockStyle.Top, Height = 24, Padding = new Padding(8, 6, 8, 0), Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        readonly Label text = new Label { Dock = DockStyle.Top, Padding = new Padding(8, 4, 8, 4) };
        BaseWizardPage selected;
        public WizardControl()
        {
            var bar = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            bar.Controls.Add(back); bar.Controls.Add(next);
            Controls.Add(bar);
            Controls.Add(text); Controls.Add(title);
            back.Click += (s, e) => Move(Direction.Backward);
            next.Click += (s, e) => Move(Direction.Forward);
        }
        public void BeginInit() { }
        public void EndInit() { if (selected == null && Pages.Count > 0) SelectedPage = Pages[0]; }
        public WizardPageCollection Pages { get; } = new WizardPageCollection();
        public BaseWizardPage SelectedPage
        {
            get { return selected; }
            set { selected = value; foreach (var p in Pages) { p.Visible = p == value; if (p == value) { p.Dock = DockStyle.Fill; p.BringToFront(); } } next.Text = value is CompletionWizardPage ? "Finish" : "Next >"; ShowTexts(); }
        }
        /// <summary>Shows the selected page's title and text in the labels above it.</summary>
        internal void ShowTexts()
        {
            title.Text = selected?.Text;
            text.Text = selected?.PageText;
            text.Height = TextRenderer.MeasureText(text.Text, text.Font, new Size(Width - 16, 0), TextFormatFlags.WordBreak).Height + 8;
        }
        public event WizardPageChangingEventHandler SelectedPageChanging;
        public event CancelEventHandler FinishClick;
        /// <summary>Goes one page forward or back, letting the handlers redirect or cancel; Next on the last page finishes.</summary>
        public void Move(Direction direction)
        {
            int i = Pages.IndexOf(selected) + (direction == Direction.Forward ? 1 : -1);
            if (i >= Pages.Count)
            {
                var c = new CancelEventArgs();
                FinishClick?.Invoke(this, c);
                if (!c.Cancel) FindForm()?.Close();
                return;
            }
            if (i < 0) return;
            // Only SelectedPageChanging is raised here; DevExpress also raises NextClick or
            // PrevClick before the move and SelectedPageChanged after it.
            var e = new WizardPageChangingEventArgs(selected, Pages[i], direction);
            SelectedPageChanging?.Invoke(this, e);
            if (!e.Cancel) SelectedPage = e.Page;
        }
    }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical, User1 }
    public partial class DXErrorProvider : ErrorProvider, ISupportInitialize
    {
        public DXErrorProvider() { }
        public DXErrorProvider(IContainer container) : base(container) { }
        public void BeginInit() { }
        public void EndInit() { }
        /// <summary>
        /// The error type is ignored, so the standard ErrorProvider icon always shows, unlike
        /// DevExpress, which picks the icon by type.
        /// </summary>
        public void SetErrorType(Control control, ErrorType type) { }
    }
}
