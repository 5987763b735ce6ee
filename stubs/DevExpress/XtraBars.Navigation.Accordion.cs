// Stand-in additions for DevExpress.XtraBars.Navigation's accordion (013's query navigator): groups and
// items built in code, the active group, hit testing, and the tree rebuilt when an update ends.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Navigation
{
    public partial class AccordionControlElement
    {
        public Image Image { get { return ImageOptions.Image; } set { ImageOptions.Image = value; } }
        public bool Enabled { get; set; } = true;
        public List<object> ContextButtons { get; } = new List<object>();
        public int Level { get { int n = 0; for (var o = OwnerElement; o != null; o = o.OwnerElement) n++; return n; } }
    }

    public partial class AccordionControlElementCollection
    {
        public AccordionControlElement this[string name] { get { return this.FirstOrDefault(e => e.Name == name); } }
    }

    public partial class ElementClickEventArgs
    {
        public bool Handled { get; set; }
    }

    public partial class AccordionControlHitInfo
    {
        public AccordionControlElement ItemInfo { get; set; }
        public bool IsInElement { get { return ItemInfo != null; } }
    }

    public partial class AccordionControl
    {
        public AccordionControlElement ActiveGroup { get; set; }

        public AccordionControlElement AddGroup() { var g = new AccordionControlElement(ElementStyle.Group); Elements.Add(g); return g; }

        public AccordionControlElement AddItem() { return new AccordionControlElement(ElementStyle.Item); }

        public AccordionControlHitInfo CalcHitInfo(Point pt) { return new AccordionControlHitInfo { ItemInfo = GetNodeAt(pt)?.Tag as AccordionControlElement }; }

        /// <summary>Ends a batch of changes and shows the elements as they now are.</summary>
        public new void EndUpdate()
        {
            foreach (var g in Elements) foreach (var c in g.Elements) c.OwnerElement = g;
            Nodes.Clear();
            foreach (var e in Elements) Nodes.Add(ToNode(e));
            base.EndUpdate();
        }
    }
}
