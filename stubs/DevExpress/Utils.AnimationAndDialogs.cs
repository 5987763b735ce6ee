// Stand-in for DevExpress.Utils (animation, adorner guides, common dialogs), DevExpress.Dialogs.Core
// (shell context menu) and the WindowsUI view's document actions: the members 009 uses. The waiting
// indicator is a label laid over the control; the guide raises its flyout query; the skinned file
// dialogs open the plain Windows Forms dialogs; the shell menu shows nothing.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Animation
{
    public enum WaitingAnimatorType { Default, Line, Ring, Bar }
    public partial class WaitingIndicatorProperties
    {
        public string Caption { get; set; }
        public string Description { get; set; }
        public ContentAlignment ContentAlignment { get; set; }
    }
    public partial class LineWaitingIndicatorProperties : WaitingIndicatorProperties { }
    public partial class RingWaitingIndicatorProperties : WaitingIndicatorProperties { }
    public partial class BarWaitingIndicatorProperties : WaitingIndicatorProperties { }

    public partial class TransitionManager : Component
    {
        Label indicator;
        public void StartWaitingIndicator(Control control, WaitingIndicatorProperties properties)
        {
            StopWaitingIndicator();
            if (control == null || control.IsDisposed) return;
            // The indicator here is a plain auto-sized label with the caption and description on
            // two lines, laid over the control. DevExpress draws its animated waiting indicator
            // instead.
            indicator = new Label { Text = properties.Caption + Environment.NewLine + properties.Description, AutoSize = true };
            control.Controls.Add(indicator);
            indicator.BringToFront();
        }
        public void StopWaitingIndicator()
        {
            var l = indicator; indicator = null;
            if (l != null && !l.IsDisposed) { l.Parent?.Controls.Remove(l); l.Dispose(); }
        }
    }
}

namespace DevExpress.Utils.VisualEffects
{
    public enum TargetElementRegion { Default, Control, Client, Header }
    public enum GuideFlyoutLocation { Default, Top, Bottom, Left, Right }
    public partial class GuideProperties
    {
        public DefaultBoolean AllowFlyoutPanel { get; set; }
        public GuideFlyoutLocation? FlyoutLocation { get; set; }
    }
    public partial class AdornerElement { }
    public partial class Guide : AdornerElement
    {
        public GuideProperties Properties { get; } = new GuideProperties();
        public object TargetElement { get; set; }
        public TargetElementRegion TargetElementRegion { get; set; }
    }
    public partial class QueryGuideFlyoutControlEventArgs : EventArgs
    {
        public Guide Guide { get; set; }
        public Control Control { get; set; }
    }
    public delegate void QueryGuideFlyoutControlEventHandler(object sender, QueryGuideFlyoutControlEventArgs e);

    public partial class AdornerUIManager : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public List<AdornerElement> Elements { get; } = new List<AdornerElement>();
        public Control Owner { get; set; }
        public bool AllowArrowKeysNavigation { get; set; }
        public bool AllowTabNavigation { get; set; }
        public DefaultBoolean ShowGuides { get; set; }
        public event QueryGuideFlyoutControlEventHandler QueryGuideFlyoutControl;
        /// <summary>Asks for the flyout control of the first guide and shows it on the owner.</summary>
        public void Show()
        {
            var g = Elements.Find(x => x is Guide) as Guide;
            var e = new QueryGuideFlyoutControlEventArgs { Guide = g };
            QueryGuideFlyoutControl?.Invoke(this, e);
            if (e.Control != null && Owner != null && !Owner.Controls.Contains(e.Control)) { Owner.Controls.Add(e.Control); e.Control.BringToFront(); }
        }
    }
}

namespace DevExpress.Utils.CommonDialogs
{
    public enum FolderBrowserDialogStyle { Default, Skinning, Wide, Compact }
}

namespace DevExpress.Dialogs.Core.View
{
    public enum ViewMode { Default, List, Details, Thumbnail, Tiles }
}

namespace DevExpress.XtraEditors
{
    /// <summary>A skinned file dialog: opens the Windows Forms dialog it wraps.</summary>
    public abstract partial class XtraFileDialogBase : Component
    {
        protected abstract FileDialog Dialog { get; }
        public string Filter { get { return Dialog.Filter; } set { Dialog.Filter = value; } }
        public int FilterIndex { get { return Dialog.FilterIndex; } set { Dialog.FilterIndex = value; } }
        public string InitialDirectory { get { return Dialog.InitialDirectory; } set { Dialog.InitialDirectory = value; } }
        public bool RestoreDirectory { get { return Dialog.RestoreDirectory; } set { Dialog.RestoreDirectory = value; } }
        public bool CheckFileExists { get { return Dialog.CheckFileExists; } set { Dialog.CheckFileExists = value; } }
        public string FileName { get { return Dialog.FileName; } set { Dialog.FileName = value; } }
        public string[] FileNames { get { return Dialog.FileNames; } }
        public string Title { get { return Dialog.Title; } set { Dialog.Title = value; } }
        public DevExpress.Dialogs.Core.View.ViewMode DefaultViewMode { get; set; }
        /// <summary>
        /// This opens the plain Windows Forms dialog, not the skinned dialog DevExpress shows.
        /// DefaultViewMode is stored but has no effect on it.
        /// </summary>
        public DialogResult ShowDialog(IWin32Window owner = null) { return Dialog.ShowDialog(owner); }
    }
    public partial class XtraOpenFileDialog : XtraFileDialogBase
    {
        readonly OpenFileDialog dlg = new OpenFileDialog();
        protected override FileDialog Dialog { get { return dlg; } }
        public bool Multiselect { get { return dlg.Multiselect; } set { dlg.Multiselect = value; } }
    }
    public partial class XtraSaveFileDialog : XtraFileDialogBase
    {
        readonly SaveFileDialog dlg = new SaveFileDialog();
        protected override FileDialog Dialog { get { return dlg; } }
    }
    public partial class XtraFolderBrowserDialog : Component
    {
        readonly FolderBrowserDialog dlg = new FolderBrowserDialog();
        public bool ShowNewFolderButton { get { return dlg.ShowNewFolderButton; } set { dlg.ShowNewFolderButton = value; } }
        public string SelectedPath { get { return dlg.SelectedPath; } set { dlg.SelectedPath = value; } }
        public string Description { get { return dlg.Description; } set { dlg.Description = value; } }
        public DevExpress.Utils.CommonDialogs.FolderBrowserDialogStyle DialogStyle { get; set; }
        /// <summary>
        /// This opens the standard Windows Forms folder browser. DialogStyle is stored but ignored,
        /// whereas DevExpress uses it to choose how its own dialog looks.
        /// </summary>
        public DialogResult ShowDialog(IWin32Window owner = null) { return dlg.ShowDialog(owner); }
    }
}

namespace DevExpress.Dialogs.Core.Items
{
    public partial interface IShellObject { string FullPath { get; } }
    public partial class ShellObject : IShellObject { public string FullPath { get; set; } }
}

namespace DevExpress.Dialogs.Core.Base.Helpers
{
    using DevExpress.Dialogs.Core.Items;
    public static partial class DialogsShellHelper
    {
        public static IShellObject ConvertPathToShellItem(string path) { return System.IO.File.Exists(path) ? new ShellObject { FullPath = path } : null; }
        public static IShellObject ConvertPathToShellFolder(string path) { return System.IO.Directory.Exists(path) ? new ShellObject { FullPath = path } : null; }
    }
}

namespace DevExpress.Dialogs.Core.ContextMenu
{
    using DevExpress.Dialogs.Core.Items;
    public partial class ContextMenuCommandEventArgs : EventArgs
    {
        public string CommandName { get; set; }
        public IShellObject FocusedObject { get; set; }
    }
    public partial class QueryMenuItemInfo
    {
        public QueryMenuItemInfo(string caption, int index, bool isSeparator, bool enabled, string commandName) { Caption = caption; Index = index; CommandName = commandName; }
        public string Caption { get; }
        public int Index { get; }
        public string CommandName { get; }
    }
    public partial class RemovedMenuItemInfo { public int Index { get; set; } }
    public partial interface ICommandsProvider
    {
        bool ProcessCommand(ContextMenuCommandEventArgs args);
        IEnumerable<QueryMenuItemInfo> QueryCustomItems(object context);
        IEnumerable<RemovedMenuItemInfo> QueryRemovedIndexes(IEnumerable<RemovedMenuItemInfo> menuItems, object context);
    }
    public partial class ContextMenuManager
    {
        public static ContextMenuManager Default { get; } = new ContextMenuManager();
        /// <summary>
        /// Nothing is shown in this stub, so the provider's commands are never queried or run.
        /// DevExpress shows the shell context menu for the selected items.
        /// </summary>
        public void ShowContextMenu(IShellObject[] selected, IShellObject focused, string folder, DevExpress.XtraEditors.Base.ContextMenu.ContextMenuWindowProviderBase provider) { }
    }
}

namespace DevExpress.XtraEditors.Base.ContextMenu
{
    public partial class ContextMenuWindowProviderBase
    {
        public ContextMenuWindowProviderBase(object lookAndFeel) { }
        public DevExpress.Dialogs.Core.ContextMenu.ICommandsProvider CommandsProvider { get; set; }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.WindowsUI
{
    public partial class FlyoutAction { public string Caption { get; set; } public string Description { get; set; } }
    public partial class Flyout { public FlyoutAction Action { get; set; } }
    public partial interface IDocumentAction { }
    public partial class DocumentAction : IDocumentAction
    {
        public DocumentAction(Func<object, bool> canExecute, Action<object> execute) { CanExecute = canExecute; Execute = execute; }
        public Func<object, bool> CanExecute { get; }
        public Action<object> Execute { get; }
        public string Caption { get; set; }
        public Image Image { get; set; }
    }
    public partial class QueryDocumentActionsEventArgs : EventArgs { public List<IDocumentAction> DocumentActions { get; } = new List<IDocumentAction>(); }
    public delegate void QueryDocumentActionsEventHandler(object sender, QueryDocumentActionsEventArgs e);
    public partial class NavigationBarsCancelEventArgs : CancelEventArgs { }
    public delegate void NavigationBarsCancelEventHandler(object sender, NavigationBarsCancelEventArgs e);
    public partial class WindowsUIView
    {
        public event QueryDocumentActionsEventHandler QueryDocumentActions;
        public event NavigationBarsCancelEventHandler NavigationBarsShowing;
    }
}

namespace DevExpress.Utils
{
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }
    public partial class DXMouseEventArgs : MouseEventArgs
    {
        public DXMouseEventArgs(MouseButtons button, int clicks, int x, int y, int delta) : base(button, clicks, x, y, delta) { }
        public bool Handled { get; set; }
    }
}
