// Stand-in for DevExpress.XtraEditors.Drawing and .ViewInfo (editor painters and view infos): painters
// draw the focus rectangle and the display text with plain GDI+ calls.
using System.Drawing;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;

namespace DevExpress.XtraEditors.ViewInfo
{
    public partial class BaseEditViewInfo
    {
        public Rectangle Bounds { get; set; }
        public string DisplayText { get; set; }
        public object EditValue { get; set; }
        public AppearanceObject PaintAppearance { get; } = new AppearanceObject();
    }

    public partial class TextEditViewInfo : BaseEditViewInfo
    {
        public Rectangle MaskBoxRect { get; set; }
    }

    public partial class ButtonEditViewInfo : TextEditViewInfo { }
    public partial class ComboBoxViewInfo : ButtonEditViewInfo { }
    public partial class ImageComboBoxEditViewInfo : ComboBoxViewInfo { }
}

namespace DevExpress.XtraEditors.Drawing
{
    public partial class BaseEditPainter
    {
        /// <summary>
        /// Draws only the text and a focus rectangle, the latter even when unfocused; DevExpress
        /// painters also draw background and border and mark focus only on a focused editor.
        /// </summary>
        public virtual void Draw(ControlGraphicsInfoArgs info)
        {
            DrawText(info);
            DrawFocusRect(info);
        }
        protected virtual void DrawFocusRect(ControlGraphicsInfoArgs info)
        {
            System.Windows.Forms.ControlPaint.DrawFocusRectangle(info.Graphics, info.Bounds);
        }
        protected virtual void DrawText(ControlGraphicsInfoArgs info)
        {
            var vi = info.ViewInfo as ViewInfo.BaseEditViewInfo;
            if (vi != null) DrawString(info, info.Bounds, vi.DisplayText, vi.PaintAppearance);
        }
        protected virtual void DrawString(ControlGraphicsInfoArgs info, Rectangle bounds, string text, AppearanceObject appearance)
        {
            if (string.IsNullOrEmpty(text)) return;
            using (var brush = new SolidBrush(appearance.ForeColor.IsEmpty ? SystemColors.ControlText : appearance.ForeColor))
                info.Graphics.DrawString(text, appearance.Font ?? System.Windows.Forms.Control.DefaultFont, brush, bounds);
        }
    }

    public partial class TextEditPainter : BaseEditPainter { }
    public partial class ButtonEditPainter : TextEditPainter { }
    public partial class ImageComboBoxEditPainter : ButtonEditPainter { }
}
