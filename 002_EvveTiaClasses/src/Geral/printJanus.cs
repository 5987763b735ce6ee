/*
 * Opens a print preview of a Janus GridEX grid, with a caller-supplied title in the page header
 * and a footer carrying today's date.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using Janus.Windows.GridEX;
using System.Drawing.Printing;
using DalviZa.Db;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Geral
{
    public class printJanus
    {

            public static void ImprimirJanus(GridEX GridJanus, string Titulo)
            {
                // Pages switch to landscape when the grid is wider than 600. The footer's month is
                // spelled out in the current culture.
                GridEXPrintDocument PD = new GridEXPrintDocument
                {
                    GridEX = GridJanus,
                    PageHeaderCenter = Titulo,
                    PageFooterCenter = "Maximus - " + DateTime.Today.ToString("dd MMMM yyyy"),
                    DefaultPageSettings = { Landscape = GridJanus.Width > 600 },
                };


                PrintPreviewDialog printPreview = new PrintPreviewDialog();
                printPreview.PrintPreviewControl.Document = PD;

                // Margins are in hundredths of an inch, so 100 gives one inch on each side.
                printPreview.PrintPreviewControl.Document.DefaultPageSettings.Margins.Left = 100;
                printPreview.PrintPreviewControl.Document.DefaultPageSettings.Margins.Right = 100;
                // The preview opens at 100% zoom and shows one row of pages.
                printPreview.PrintPreviewControl.Zoom = 1.0;
                printPreview.PrintPreviewControl.Rows = 1;
                printPreview.Name = "Maximus Sistemas";

                // Show is non-modal, so the method returns while the preview window stays open.
                printPreview.Show();
            }


        
    }

}
