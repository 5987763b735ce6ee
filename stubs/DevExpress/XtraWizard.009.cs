// Stand-in for DevExpress.XtraWizard (wizard control and its pages): a panel that shows one page at a
// time with Back/Next/Finish buttons and raises the page-changing and finish events.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraWizard
{
    public enum Direction { Forward, Backward }

    public partial class BaseWizardPage : Panel
    {
        public bool AllowBack { get; set; } = true;
        public bool AllowCancel { get; set; } = true;
    }
    public partial class WizardPage : BaseWizardPage { public string DescriptionText { get; set; } = ""; }
    public partial class WelcomeWizardPage : BaseWizardPage { public string IntroductionText { get; set; } = ""; }
    public partial class CompletionWizardPage : BaseWizardPage { public string FinishText { get; set; } = ""; public string ProceedText { get; set; } = ""; }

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
        readonly Button back = new Button { Text = "< Back", Dock = DockStyle.Right };
        readonly Button next = new Button { Text = "Next >", Dock = DockStyle.Right };
        BaseWizardPage selected;
        public WizardControl()
        {
            var bar = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            bar.Controls.Add(back); bar.Controls.Add(next);
            Controls.Add(bar);
            back.Click += (s, e) => Move(Direction.Backward);
            next.Click += (s, e) => Move(Direction.Forward);
        }
        public void BeginInit() { }
        public void EndInit() { if (selected == null && Pages.Count > 0) SelectedPage = Pages[0]; }
        public WizardPageCollection Pages { get; } = new WizardPageCollection();
        public BaseWizardPage SelectedPage
        {
            get { return selected; }
            set { selected = value; foreach (var p in Pages) { p.Visible = p == value; if (p == value) p.Dock = DockStyle.Fill; } next.Text = value is CompletionWizardPage ? "Finish" : "Next >"; }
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
        public void SetErrorType(Control control, ErrorType type) { }
    }
}
