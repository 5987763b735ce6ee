/*
 * Lets a form be moved by dragging one of its controls. Draggable wires the control's mouse
 * handlers, which record the cursor and form positions on button press and shift the form by the
 * cursor's travel while the button is down.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Max.Desktop.Utils
{
    public class FormConfig
    {
        /// <summary>
        /// The state is static, so the handlers from every Draggable call act on the form passed
        /// most recently.
        /// </summary>
        private static bool dragging = false;
        private static Point dragCursorPoint;
        private static Point dragFormPoint;
        private static Form frm;
        private static Control control;
        public static void Draggable(Form frmRef, Control controlRef)
        {
            frm = frmRef;
            control = controlRef;
            control.MouseDown += new MouseEventHandler(Control_MouseDown);
            control.MouseUp += new MouseEventHandler(Control_MouseUp);
            control.MouseMove += new MouseEventHandler(Control_MouseMove);
        }

        private static void Control_MouseDown(object sender, MouseEventArgs e)
        {
            dragging = true;
            dragCursorPoint = Cursor.Position;
            dragFormPoint = frm.Location;
        }

        private static void Control_MouseMove(object sender, MouseEventArgs e)
        {
            if (dragging)
            {
                // For example, a press at screen point (500,300) with the form at (100,100), then
                // a move to (520,310), gives an offset of (20,10) and puts the form at (120,110).
                Point dif = Point.Subtract(Cursor.Position, new Size(dragCursorPoint));
                frm.Location = Point.Add(dragFormPoint, new Size(dif));
            }
        }

        private static void Control_MouseUp(object sender, MouseEventArgs e)
        {
            dragging = false;
        }
    }
}
