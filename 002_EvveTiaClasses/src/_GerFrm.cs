/*
 * Shows a form modeless and brings it to the front, restoring it first when it is minimized. A
 * form named FrmLogin is instead shown modally, which blocks the caller until it closes.
 */
using System.Windows.Forms;

namespace EvveTia.Classes
{
  public static  class _GerFrm
    {
        /// <summary>
        /// Exibe o Form passado por parametro
        /// </summary>
        /// <param name="frm"></param>
        public static void GFrm(Form frm)
        {
                // Only the form's Name decides the modal path, so any form named FrmLogin blocks
                // its caller.
                if(frm.Name != "FrmLogin")
                {
                frm.Show();
                switch (frm.WindowState)
                {
                    case FormWindowState.Normal:
                        frm.BringToFront();
                        break;
                    case FormWindowState.Minimized:
                        // A minimized form returns maximized when it can be maximized, and at
                        // normal size otherwise.
                        if (frm.MaximizeBox == true)
                        {
                            frm.WindowState = FormWindowState.Maximized;
                            frm.BringToFront();
                        }
                        else
                        {
                            frm.WindowState = FormWindowState.Normal;
                            frm.BringToFront();
                        }
                        break;
                    case FormWindowState.Maximized:
                        frm.BringToFront();
                        break;
                    default:
                        break;
                }
            }
            else
            {
                frm.ShowDialog();
            }
        }
    }
}
