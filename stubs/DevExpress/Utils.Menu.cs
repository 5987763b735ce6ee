// Stand-in for DevExpress.Utils.Menu (DX context-menu items): plain item tree whose items raise Click.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.Utils.Menu
{
    public partial class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click) { Caption = caption; if (click != null) Click += click; }
        public DXMenuItem(string caption, EventHandler click, Image image) : this(caption, click) { Image = image; }
        public string Caption { get; set; }
        public object Tag { get; set; }
        public Image Image { get; set; }
        public Svg.SvgImage SvgImage { get; set; }
        public bool BeginGroup { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public event EventHandler Click;
    }

    public partial class DXMenuCheckItem : DXMenuItem
    {
        public DXMenuCheckItem() { }
        public DXMenuCheckItem(string caption) : base(caption) { }
        public DXMenuCheckItem(string caption, bool check) : base(caption) { Checked = check; }
        public bool Checked { get; set; }
        public event EventHandler CheckedChanged;
    }

    public partial class DXMenuItemCollection : List<DXMenuItem> { }

    public partial class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { }
        public DXSubMenuItem(string caption) : base(caption) { }
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
        public event EventHandler BeforePopup;
    }

    public enum MenuViewType { Menu, RadialMenu }

    public partial class DXPopupMenu : DXSubMenuItem
    {
        public DXPopupMenu() { }
        public MenuViewType MenuViewType { get; set; }
    }

    public partial class DXMenuItemEventArgs : EventArgs
    {
        public DXMenuItemEventArgs(DXMenuItem item) { Item = item; }
        public DXMenuItem Item { get; }
    }

    public partial class SkinMenuManager
    {
        public SkinMenuManager(object lookAndFeel) { }
        /// <summary>
        /// Nothing pops up in this stub, so no item's Click is raised through it. DevExpress shows
        /// the menu at the given point of the control.
        /// </summary>
        public void ShowPopupMenu(DXPopupMenu menu, System.Windows.Forms.Control control, Point pos) { }
    }
}
