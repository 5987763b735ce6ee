/*
 * Opens a print preview of a Janus GridEX grid, with the given title centered in the page header
 * and today's date in the footer. Grids wider than 600 pixels print in landscape.
 */
using System;
using Janus.Windows.GridEX;
using System.Windows.Forms;

namespace EvveTia
{
    public class printJanus
    {
        public static void ImprimirJanus(GridEX GridJanus, String Titulo)
        {
            GridEXPrintDocument doc = new GridEXPrintDocument();
            doc.GridEX = GridJanus;
            doc.PageHeaderCenter = Titulo;
            doc.PageFooterCenter = "Soldaren Sistemas - " + DateTime.Today.ToString("dd MMMM yyyy");

            // The width is read from the on-screen control, so resizing the window can change the
            // page orientation.
            doc.DefaultPageSettings.Landscape = GridJanus.Width > 600;
            PrintPreviewDialog preview = new PrintPreviewDialog();
            preview.PrintPreviewControl.Document = doc;
            // Margins are in hundredths of an inch, so 100 gives one inch on each side.
            preview.PrintPreviewControl.Document.DefaultPageSettings.Margins.Left = 100;
            preview.PrintPreviewControl.Document.DefaultPageSettings.Margins.Right = 100;
            preview.PrintPreviewControl.Zoom = 1;
            preview.PrintPreviewControl.Rows = 1;
            preview.Name = "Soldaren Sistemas";
            // Show returns at once instead of blocking the way ShowDialog does.
            preview.Show();
        }
    }
}
