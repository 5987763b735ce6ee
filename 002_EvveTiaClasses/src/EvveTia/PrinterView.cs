/*
 * Shows a print preview for a PrintDocument in a restyled preview dialog, and can build such a
 * document from a capture of the screen. View changes the dialog's toolbar, hides two stock items,
 * adds its own print and close buttons, then blocks until the dialog closes and disposes it.
 * PrintForm copies a screen rectangle into a bitmap, makes a landscape document whose one page
 * draws that bitmap, and hands it to View.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace EvveTia
{
    public class PrinterView
    {
        //Exibe o visualizador de impressão.
        //Ele utiliza um objeto do tipo PrintDocument como parâmetro.
        public static void View(PrintDocument printDoc)
        {
            PrintPreviewDialog printView = new PrintPreviewDialog();
            // The toolbar and the preview control are found by type among the dialog's child
            // controls.
            ToolStrip toolStrip = printView.Controls.OfType<ToolStrip>().FirstOrDefault();
            PrintPreviewControl printPrevControl = printView.Controls.OfType<PrintPreviewControl>().FirstOrDefault();
            printPrevControl.BackColor = System.Drawing.Color.FromArgb(175, 201, 224);

            toolStrip.BackgroundImage = EvveTia.Properties.Resources.PicCaption;
            toolStrip.BackgroundImageLayout = ImageLayout.Stretch;
            toolStrip.Height = 32;

            // Toolbar items are addressed by position, so indexes 0, 1 and 9 depend on the stock
            // item order of the preview dialog's toolbar.
            toolStrip.Items[0].Visible = false;
            
            toolStrip.Items[1].Image = EvveTia.Properties.Resources.zoom; 
            toolStrip.Items[1].DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;

            toolStrip.Items[9].Visible = false;

            ToolStripButton button = new ToolStripButton();

            button = new ToolStripButton() { ToolTipText = "Imprimir", Text = "Imprimir", Name = "btnImprimir", Image = EvveTia.Properties.Resources.printer };
            // On OK with valid settings the chosen settings are copied to the document before
            // Print, so it goes to the chosen printer. On OK with invalid settings a "no printer
            // installed" message is shown. On cancel the user is asked to select a valid printer.
            button.Click += delegate(object sender, EventArgs args)
            {
                PrintDialog printDialog = new PrintDialog();                                            
                if (printDialog.ShowDialog() == DialogResult.OK)                                        
                {                                                                                       
                    if (printDialog.PrinterSettings.IsValid)                                            
                    {                                                                                   
                        printDoc.PrinterSettings = printDialog.PrinterSettings;                         
                        printDoc.Print();                                                               
                    }                                                                                   
                    else                                                                                
                    {                                                                                   
                        MessageBox.Show("Não há impressora instalada!!!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }                                                                                   
                }                                                                                       
                else
                {
                    MessageBox.Show("Selecione uma impressora válida!!!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            };
            toolStrip.Items.Add(button);

            // Reusing the variable does not affect the print button, which is already added and
            // whose handler captured printDoc, not the variable.
            button = new ToolStripButton() { ToolTipText = "Fechar", Text = "Fechar", Name = "btnClose", Image = EvveTia.Properties.Resources.close };
            button.Click += delegate(object sender, EventArgs args)
            {
                // Closing here ends the ShowDialog call below.
                printView.Close();
            };
            toolStrip.Items.Add(button);

            printView.Document = printDoc;
            printView.FormBorderStyle = FormBorderStyle.Fixed3D;
            printView.PrintPreviewControl.Zoom = 1;
            printView.AutoSizeMode = AutoSizeMode.GrowOnly;
            printView.MinimizeBox = true;
            printView.MaximizeBox = true;
            // With no control box the title bar has no buttons, so the Fechar button added above
            // is the way to leave the preview.
            printView.ControlBox = false;
            printView.FormBorderStyle = FormBorderStyle.FixedDialog;
            printView.WindowState = FormWindowState.Maximized;

            // ShowDialog blocks until the dialog closes, so the dialog is disposed only after the
            // user is done with it.
            printView.ShowDialog();
            printView.Close();
            printView.Dispose();
        }

        //Passando um Form como parâmetro, este será capturado e de colocado em uma imagem
        public static void PrintForm(Form frm, int left, int top, int width, int height)
        {
            PrintDocument document = new PrintDocument();
            // The form's Graphics is used only as the format source for the bitmap.
            Graphics graphics = frm.CreateGraphics();
            // The bitmap is width x height, and the copy below fills it from the origin with the
            // same area taken from the screen at left, top.
            Bitmap memoryImage = new Bitmap(width, height, graphics);
            Graphics memoryGraphics = Graphics.FromImage(memoryImage);
            // For example, left 100, top 50, width 800 and height 600 copy screen pixels 100..899
            // by 50..649 into bitmap pixels 0..799 by 0..599.
            memoryGraphics.CopyFromScreen(left, top, 0, 0, new Size(width, height));

            document.PrintPage += delegate(object sender, PrintPageEventArgs e) 
            {
                // HasMorePages is never set, so the document has exactly one page, with the bitmap
                // drawn unscaled at the page origin.
                e.Graphics.DrawImage(memoryImage, 0, 0);
            };

            document.DefaultPageSettings.Landscape = true; //Paisagem
            // With OriginAtMargins false, the 0,0 used by DrawImage is the top-left of the
            // printable area, not the top-left of the margins.
            document.OriginAtMargins = false;

            PrinterView.View(document);
        }
    }
}
