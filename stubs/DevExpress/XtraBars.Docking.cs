// Stand-in for DevExpress.XtraBars.Docking, .Docking2010 (document manager, views) and .Navigation:
// dock panels are plain docked Panels (a caption with a close button over their container); one made visible
// is placed on its manager's form at its side, between the ribbon and the Fill content; the document manager keeps its views
// and documents (MDI children of its MdiParent become documents; the active one is brought to the front).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars.Docking
{
    public enum DockingStyle { Float, Top, Bottom, Left, Right, Fill }
    public enum DockVisibility { Visible, Hidden, AutoHide }

    public partial class DockingOptions
    {
        public bool ShowCaptionImage { get; set; }
        public bool ShowCloseButton { get; set; } = true;
    }

    public partial class DockPanelOptions
    {
        public bool AllowDockAsTabbedDocument { get; set; }
        public bool ShowCloseButton { get; set; } = true;
    }

    public partial class ControlContainer : Panel { }

    public partial class DockPanelCancelEventArgs : CancelEventArgs
    {
        public DockPanelCancelEventArgs(DockPanel panel) { Panel = panel; }
        public DockPanel Panel { get; }
    }
    public delegate void DockPanelCancelEventHandler(object sender, DockPanelCancelEventArgs e);
    public partial class DockPanelEventArgs : EventArgs
    {
        public DockPanelEventArgs(DockPanel panel) { Panel = panel; }
        public DockPanel Panel { get; }
    }
    public delegate void DockPanelEventHandler(object sender, DockPanelEventArgs e);

    public partial class DockPanel : Panel
    {
        DockVisibility visibility;
        readonly Label caption = new Label { Dock = DockStyle.Top, Height = 22, TextAlign = ContentAlignment.MiddleLeft, BackColor = SystemColors.ActiveCaption, ForeColor = SystemColors.ActiveCaptionText };
        public DockPanel()
        {
            // The close button is always added, whatever DockingOptions.ShowCloseButton or
            // Options.ShowCloseButton say, while in DevExpress setting either to false hides it.
            var close = new Button { Text = "\u00d7", Dock = DockStyle.Right, Width = 22, FlatStyle = FlatStyle.Flat };
            close.Click += (s, e) => Close();
            caption.Controls.Add(close);
            Controls.Add(caption);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); caption.Text = Text; }
        /// <summary>The container fills the panel below the caption.</summary>
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (e.Control is ControlContainer) { e.Control.Dock = DockStyle.Fill; e.Control.BringToFront(); } }
        /// <summary>Shown the first time, the panel goes on its manager's form at its saved side with its original size, laid out between the ribbon and the Fill content.</summary>
        void Place()
        {
            var form = DockManager?.Form;
            if (visibility == DockVisibility.Hidden || form == null || Parent != null) return;
            Dock = SavedDock != DockingStyle.Float ? SavedDock : Dock;
            if (!OriginalSize.IsEmpty) Size = OriginalSize;
            DevExpress.XtraBars.Ribbon.DockedFirst.Order(form);
            form.Controls.Add(this);
        }
        public Guid ID { get; set; }
        public Size OriginalSize { get; set; }
        public DockingStyle SavedDock { get; set; }
        public int SavedIndex { get; set; }
        public bool FloatVertical { get; set; }
        public DockPanelOptions Options { get; } = new DockPanelOptions();
        public DevExpress.XtraEditors.ImageOptions ImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
        public DockManager DockManager { get; set; }
        public ControlContainer ControlContainer { get { foreach (Control c in Controls) if (c is ControlContainer cc) return cc; return null; } }
        public new DockingStyle Dock
        {
            get { return base.Dock == DockStyle.Top ? DockingStyle.Top : base.Dock == DockStyle.Bottom ? DockingStyle.Bottom : base.Dock == DockStyle.Left ? DockingStyle.Left : base.Dock == DockStyle.Right ? DockingStyle.Right : base.Dock == DockStyle.Fill ? DockingStyle.Fill : DockingStyle.Float; }
            // Float maps to no docking here, so the panel stays inside its parent instead of
            // moving to a separate floating window as in DevExpress.
            set { base.Dock = value == DockingStyle.Top ? DockStyle.Top : value == DockingStyle.Bottom ? DockStyle.Bottom : value == DockingStyle.Left ? DockStyle.Left : value == DockingStyle.Right ? DockStyle.Right : value == DockingStyle.Fill ? DockStyle.Fill : DockStyle.None; }
        }
        /// <summary>
        /// AutoHide is shown here just like Visible, while DevExpress collapses an auto-hidden
        /// panel to a tab on the form's edge.
        /// </summary>
        public DockVisibility Visibility { get { return visibility; } set { visibility = value; Visible = value != DockVisibility.Hidden; Place(); } }
        /// <summary>
        /// Closing here only hides the panel, with no ClosingPanel or ClosedPanel raised and no
        /// move to HiddenPanels. In DevExpress, closing raises the cancelable ClosingPanel, then
        /// ClosedPanel, and the panel moves to HiddenPanels.
        /// </summary>
        public void Close() { Visibility = DockVisibility.Hidden; }
        public new void Show() { Visibility = DockVisibility.Visible; }
        public new void Hide() { Visibility = DockVisibility.Hidden; }
        public event DockPanelCancelEventHandler ClosingPanel;
        public event DockPanelEventHandler ClosedPanel;
    }

    public partial class DockPanelCollection : List<DockPanel>
    {
        readonly DockManager manager;
        public DockPanelCollection(DockManager manager) { this.manager = manager; }
        public void AddRange(params DockPanel[] panels) { base.AddRange(panels); foreach (var p in panels) p.DockManager = manager; }
        public DockPanel this[string name] { get { return Find(p => p.Name == name || p.Text == name); } }
    }

    public partial class DockManager : Component, ISupportInitialize
    {
        public DockManager() { HiddenPanels = new DockPanelCollection(this); Panels = new DockPanelCollection(this); }
        public DockManager(IContainer container) : this() { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public ContainerControl Form { get; set; }
        public object MenuManager { get; set; }
        public BarAndDockingController Controller { get; set; }
        public DockingOptions DockingOptions { get; } = new DockingOptions();
        public DockPanelCollection HiddenPanels { get; }
        public DockPanelCollection Panels { get; }
        public List<string> TopZIndexControls { get; } = new List<string>();
        public event DockPanelCancelEventHandler ClosingPanel;
        public event DockPanelEventHandler ClosedPanel;
    }
}

namespace DevExpress.XtraBars.Docking2010
{
    public partial class ViewEventArgs : EventArgs
    {
        public ViewEventArgs(Views.BaseView view) { View = view; }
        public Views.BaseView View { get; }
    }
    public delegate void ViewEventHandler(object sender, ViewEventArgs e);

    public partial class DocumentManager : Component, ISupportInitialize
    {
        Views.BaseView view;
        public DocumentManager() { }
        public DocumentManager(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public Views.BaseView View { get { return view; } set { ViewChanging?.Invoke(this, new ViewEventArgs(value)); view = value; if (value != null) value.Manager = this; } }
        public Views.ViewCollection ViewCollection { get; } = new Views.ViewCollection();
        Form mdiParent;
        public Form MdiParent
        {
            get { return mdiParent; }
            set
            {
                mdiParent = value;
                if (value == null) return;
                value.ControlAdded += (s, e) => WatchMdiClient(e.Control as MdiClient);
                foreach (Control c in value.Controls) WatchMdiClient(c as MdiClient);
                value.MdiChildActivate += (s, e) => { var f = value.ActiveMdiChild; if (f != null && View != null && View.ActiveDocument?.Control != f) View.ActivateDocument(f); };
            }
        }
        /// <summary>Each MDI child becomes a document of the view; one leaving the MDI area (closed) is removed.</summary>
        void WatchMdiClient(MdiClient client)
        {
            if (client == null) return;
            client.ControlAdded += (s, e) => View?.AddDocument(e.Control);
            client.ControlRemoved += (s, e) => View?.RemoveDocumentOf(e.Control);
        }
        public ContainerControl ContainerControl { get; set; }
        public DefaultBoolean ShowThumbnailsInTaskBar { get; set; }
        public BarAndDockingController BarAndDockingController { get; set; }
        public object MenuManager { get; set; }
        public event Views.DocumentEventHandler DocumentActivate;
        public event ViewEventHandler ViewChanging;
        internal void RaiseDocumentActivate(Views.BaseDocument d) { DocumentActivate?.Invoke(this, new Views.DocumentEventArgs(d)); }
    }
}

namespace DevExpress.XtraBars.Docking2010.Customization
{
    public enum TransitionAnimation { None, HorizontalSlide, VerticalSlide, Fade, SlideFadeIn }
}

namespace DevExpress.XtraBars.Docking2010.Views
{
    public enum DockingViewStyle { Default, Classic, Light }

    public partial class BaseDocument : Component
    {
        public string Caption { get; set; }
        public Control Control { get; set; }
        public Form Form { get { return Control as Form; } }
        public object Tag { get; set; }
        public DevExpress.XtraEditors.ImageOptions ImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
    }

    public partial class DocumentEventArgs : EventArgs
    {
        public DocumentEventArgs(BaseDocument document) { Document = document; }
        public BaseDocument Document { get; }
    }
    public delegate void DocumentEventHandler(object sender, DocumentEventArgs e);
    public partial class DocumentCancelEventArgs : CancelEventArgs
    {
        public DocumentCancelEventArgs(BaseDocument document) { Document = document; }
        public BaseDocument Document { get; }
    }
    public delegate void DocumentCancelEventHandler(object sender, DocumentCancelEventArgs e);

    public partial class BaseView : Component, ISupportInitialize
    {
        BaseDocument active;
        public void BeginInit() { }
        public void EndInit() { }
        public DocumentManager Manager { get; internal set; }
        public List<BaseDocument> Documents { get; } = new List<BaseDocument>();
        public BaseDocument ActiveDocument { get { return active; } }
        public string Caption { get; set; }
        public bool UseLoadingIndicator { get; set; }
        public bool UseSplashScreen { get; set; }
        public virtual BaseDocument AddDocument(Control control)
        {
            var d = Documents.Find(x => x.Control == control);
            if (d != null) { Activate(d); return d; }
            d = CreateDocument(control);
            d.Caption = control.Text;
            Documents.Add(d);
            if (Manager?.MdiParent != null && control is Form f && !f.TopLevel == false) { f.MdiParent = Manager.MdiParent; }
            else if (Manager?.MdiParent != null && !(control is Form)) { control.Dock = DockStyle.Fill; Manager.MdiParent.Controls.Add(control); control.BringToFront(); }
            Activate(d);
            return d;
        }
        public BaseDocument AddDocument(Control control, string caption) { var d = AddDocument(control); d.Caption = caption; return d; }
        protected virtual BaseDocument CreateDocument(Control control) { return new Tabbed.Document { Control = control }; }
        public void ActivateDocument(Control control) { var d = Documents.Find(x => x.Control == control); if (d != null) Activate(d); }
        public void ActivateDocument(BaseDocument document) { if (document != null) Activate(document); }
        internal void RemoveDocumentOf(Control control) { var d = Documents.Find(x => x.Control == control); if (d != null) Controller_Close(d); }
        public void Activate(BaseDocument d)
        {
            active = d;
            // the active document is the one shown: in front of the other documents
            if (Manager?.MdiParent != null && d?.Control != null) { (d.Control.Parent as MdiClient)?.BringToFront(); d.Control.BringToFront(); }
            DocumentActivated?.Invoke(this, new DocumentEventArgs(d)); Manager?.RaiseDocumentActivate(d);
        }
        public bool Controller_Close(BaseDocument d)
        {
            Documents.Remove(d);
            if (active == d) active = null;
            DocumentClosed?.Invoke(this, new DocumentEventArgs(d));
            if (active == null && Documents.Count > 0) Activate(Documents[Documents.Count - 1]);
            return true;
        }
        public event DocumentEventHandler DocumentActivated;
        public event DocumentEventHandler DocumentClosed;
        public event DocumentCancelEventHandler DocumentClosing;
    }

    public partial class ViewCollection : List<BaseView>
    {
        public void AddRange(params BaseView[] views) { base.AddRange(views); }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.Tabbed
{
    public partial class Document : BaseDocument { }

    public partial class DocumentGroupProperties
    {
        public DevExpress.XtraTab.ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
        public bool ShowTabHeader { get; set; } = true;
    }
    public partial class DocumentProperties
    {
        public bool AllowFloat { get; set; } = true;
        public bool AllowClose { get; set; } = true;
    }

    public partial class TabbedView : BaseView
    {
        public TabbedView() { }
        public TabbedView(IContainer container) { container?.Add(this); }
        public DocumentGroupProperties DocumentGroupProperties { get; } = new DocumentGroupProperties();
        public DocumentProperties DocumentProperties { get; } = new DocumentProperties();
        public bool ShowDocumentSelectorMenuOnCtrlAltDownArrow { get; set; }
        public DefaultBoolean UseDocumentSelector { get; set; }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.WindowsUI
{
    public interface IContentContainer
    {
        string Caption { get; set; }
    }

    public partial class ContentContainer : Component, IContentContainer, ISupportInitialize
    {
        public ContentContainer() { }
        public ContentContainer(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public string Name { get; set; }
        public string Caption { get; set; }
        public List<BaseDocument> Items { get; } = new List<BaseDocument>();
    }

    public partial class PageGroupProperties
    {
        public DefaultBoolean ShowPageHeaders { get; set; }
        public DevExpress.XtraBars.Docking2010.Customization.TransitionAnimation SwitchDocumentAnimationMode { get; set; }
    }
    public partial class PageGroup : ContentContainer
    {
        public PageGroup() { }
        public PageGroup(IContainer container) : base(container) { }
        public PageGroupProperties Properties { get; } = new PageGroupProperties();
    }

    public partial class FlyoutButtons { }
    public partial class Flyout : ContentContainer
    {
        public Flyout() { }
        public Flyout(IContainer container) : base(container) { }
        public MessageBoxButtons FlyoutButtons { get; set; }
        public BaseDocument Document { get; set; }
    }

    public partial class WindowsUIView : BaseView
    {
        public WindowsUIView() { }
        public WindowsUIView(IContainer container) { container?.Add(this); }
        public DefaultBoolean AddTileWhenCreatingDocument { get; set; }
        public List<IContentContainer> ContentContainers { get; } = new List<IContentContainer>();
        public new DefaultBoolean UseSplashScreen { get; set; }
        /// <summary>
        /// No flyout is shown here and OK is always returned, whereas DevExpress shows the flyout
        /// modally and returns the result of the button the user chooses.
        /// </summary>
        public DialogResult ShowFlyoutDialog(Flyout flyout) { return DialogResult.OK; }
    }
}

namespace DevExpress.XtraBars.Navigation
{
    public enum ElementStyle { Group, Item }

    public partial class AccordionControlElement : Component
    {
        public AccordionControlElement() { }
        public AccordionControlElement(ElementStyle style) { Style = style; }
        public string Name { get; set; }
        public string Text { get; set; }
        public string Hint { get; set; }
        public object Tag { get; set; }
        public bool Expanded { get; set; }
        public bool Visible { get; set; } = true;
        public ElementStyle Style { get; set; }
        public DevExpress.XtraEditors.ImageOptions ImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
        public AccordionControlElementCollection Elements { get; } = new AccordionControlElementCollection();
        /// <summary>
        /// Nothing here sets OwnerElement, so it stays null even for nested elements, while in
        /// DevExpress it gives the parent group.
        /// </summary>
        public AccordionControlElement OwnerElement { get; internal set; }
        /// <summary>
        /// Click is never raised here, and clicks come only through AccordionControl.ElementClick,
        /// whereas DevExpress raises both.
        /// </summary>
        public event EventHandler Click;
    }

    public partial class AccordionControlElementCollection : List<AccordionControlElement>
    {
        public void AddRange(params AccordionControlElement[] e) { base.AddRange(e); }
    }

    public partial class AccordionElementDragOverEventArgs : EventArgs
    {
        public AccordionControlElement Element { get; set; }
        public object TargetOwner { get; set; }
        public int TargetIndex { get; set; }
        public bool CanDrop { get; set; } = true;
    }
    public delegate void AccordionElementDragOverEventHandler(object sender, AccordionElementDragOverEventArgs e);

    public partial class EndAccordionElementDraggingEventArgs : EventArgs
    {
        public AccordionControlElement Element { get; set; }
        public object TargetOwner { get; set; }
        public int TargetIndex { get; set; }
        public bool Cancel { get; set; }
    }
    public delegate void EndAccordionElementDraggingEventHandler(object sender, EndAccordionElementDraggingEventArgs e);

    public partial class AccordionOptionsMinimizing
    {
        public DefaultBoolean AllowMinimizeMode { get; set; }
    }

    public partial class AccordionControl : TreeView, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        /// <summary>
        /// AllowElementDragging has no effect, and ElementDragOver and EndElementDragging are never
        /// raised, because the tree offers no element dragging, while in DevExpress dragging raises
        /// both events.
        /// </summary>
        public bool AllowElementDragging { get; set; }
        public AccordionOptionsMinimizing OptionsMinimizing { get; } = new AccordionOptionsMinimizing();
        public AccordionControlElementCollection Elements { get; } = new AccordionControlElementCollection();
        public AccordionControlElement SelectedElement { get; set; }
        public event ElementClickEventHandler ElementClick;
        public event AccordionElementDragOverEventHandler ElementDragOver;
        public event EndAccordionElementDraggingEventHandler EndElementDragging;
        /// <summary>
        /// Nodes are built once, when the control is created, so elements added or changed later do
        /// not show, unlike DevExpress, which reflects changes to Elements.
        /// </summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            Nodes.Clear();
            foreach (var e in Elements) Nodes.Add(ToNode(e));
        }
        /// <summary>
        /// Visible and Expanded are not read, so hidden elements still get nodes and every group
        /// starts collapsed, whereas DevExpress hides invisible elements and opens expanded groups.
        /// </summary>
        TreeNode ToNode(AccordionControlElement e)
        {
            var n = new TreeNode(e.Text) { Tag = e };
            foreach (var c in e.Elements) n.Nodes.Add(ToNode(c));
            return n;
        }
        protected override void OnNodeMouseClick(TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseClick(e);
            var el = e.Node.Tag as AccordionControlElement;
            if (el != null) { SelectedElement = el; ElementClick?.Invoke(this, new ElementClickEventArgs(el)); }
        }
    }

    public partial class ElementClickEventArgs : EventArgs
    {
        public ElementClickEventArgs(AccordionControlElement element) { Element = element; }
        public AccordionControlElement Element { get; }
    }
    public delegate void ElementClickEventHandler(object sender, ElementClickEventArgs e);
}
