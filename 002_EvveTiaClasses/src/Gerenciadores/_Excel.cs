/*
 * Exports tabular data (an OLE DB reader, a DataTable or a Janus GridEX) to a new Excel instance,
 * building one sheet named "Geral". Each export overload lays the sheet out the same way: a title
 * merged over rows 1–2, bold headers on row 3, and data from row 4. It then either saves to
 * FileDir and quits Excel, or leaves Excel open and visible. RetornaLetra turns 0-based column
 * indexes into column letters for the ranges. The RetornaColunas helpers list a source's column
 * names, for example to build the Colunas argument.
 */
using System;
using EXCEL = Microsoft.Office.Interop.Excel;
using FBT= FastColoredTextBoxNS;
using System.Data;
using System.Data.OleDb;
using System.Collections.Generic;
using System.Linq;
namespace EvveTia.Classes.Gerenciadores
{
    public static class _Excel
    {

        /// <summary>
        /// Maps a 0-based column index to an Excel column letter. Indexes below 26 give one letter
        /// (0 gives A, 25 gives Z). From 26 on, the result is "A" plus a second letter (26 gives
        /// AA, 27 gives AB).
        /// </summary>
        private static string RetornaLetra(int Numero)
        {
            string b = "";
            if (Numero >= 26)
            {
                b = "A" + (Convert.ToString(Convert.ToChar(65 + (Numero - 26))));
            }
            else
            {
                b = Convert.ToString(Convert.ToChar(65 + Numero));
            }
            return b;
        }

        /// <summary>
        /// Reads the reader forward until Read returns false, so it is left at its end. Only fields
        /// whose names match an entry of Colunas are exported, in Colunas order.
        /// </summary>
        public static void ExportarExcell(string Cabecalho, string FileDir, string[] Colunas, OleDbDataReader Data,bool Gravar=true)
        {
            
            // Starts a new Excel instance through a COM class ID and casts it to the interop
            // Application. Each call opens its own instance.
            EXCEL.Application excel = (EXCEL.Application)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));
            EXCEL.Workbook wb = excel.Workbooks.Add(Type.Missing);
            EXCEL.Worksheet ws;
            int linha = 0;
            int linhaver = 3;
            string letra = "";
            // NColunas maps each requested name to its field index. A repeated name in Colunas
            // makes Add throw. A name that no field matches keeps index 0, so its column is filled
            // from the reader's first field.
            Dictionary<string, int> NColunas = new Dictionary<string, int>();

            for (int i = 0; i < Colunas.Length; i++)
            {
                NColunas.Add(Colunas[i], 0);
            }
            


            // When saving, Excel stays hidden while the sheet is filled; otherwise the user sees
            // it fill.
            excel.Visible = !Gravar;
            ((EXCEL.Worksheet)wb.Worksheets[1]).Name = "Geral";

            // Column A of the active sheet is then given the text format "@", and the title text
            // is placed in A1.
            ws = (EXCEL.Worksheet)wb.Worksheets[1];

            ((EXCEL.Range)excel.Columns["A:A", Type.Missing]).NumberFormat = "@";
            
            ((EXCEL.Range)ws.Cells[1, 1]).set_Value(Type.Missing, Cabecalho);            

            // linha counts the matches and sets how wide the header and title ranges are. Each
            // match writes its field name into row 3 under the matching Colunas position.
            for (int i = 0; i < Data.FieldCount; i++)
            {
                for (int x = 0; x < Colunas.Length; x++)
                {
                    // Names are compared upper-cased, so the match ignores case. Headings are
                    // written in Colunas order.
                    if (Data.GetName(i).ToUpper() == Colunas[x].ToUpper())
                    {
                        NColunas[Colunas[x]] = i;
                        linha++;
                        ws.Cells[linhaver, x + 1] = Data.GetName(i);
                    }
                }
            }

            // letra is the last header column. With three matched fields, linha is 3 and
            // RetornaLetra(2) gives "C", so the header is A3:C3 and the title spans A1:C2.
            letra = RetornaLetra(linha - 1);

            excel.get_Range("A" + linhaver, letra + linhaver).Select();
            ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();

            excel.get_Range("A" + linhaver, letra + linhaver).Font.Bold = false;
            excel.get_Range("A" + linhaver, letra + linhaver).Font.Bold = true;

            // The title range is merged, bolded, set to size 14 and centered across the header
            // width.
            excel.get_Range("A1", letra + "2").Select();
            excel.get_Range("A1", letra + "2").Merge(Type.Missing);
            excel.get_Range("A1", letra + "2").Font.Bold = true;
            excel.get_Range("A1", letra + "2").Font.Size = 14;
            excel.get_Range("A1", letra + "2").HorizontalAlignment = EXCEL.XlHAlign.xlHAlignCenter;
            // Data rows start on row 4, just below the headers.
            linha = linhaver + 1;
            
            // Every value goes through Convert.ToString, so cells receive strings; a DBNull value
            // becomes an empty string.
            while (Data.Read())
            {

                for(int i = 0; i < Colunas.Length; i++)
                {
                    ((EXCEL.Range)ws.Cells[linha, i + 1]).set_Value(Type.Missing, (Convert.ToString(Data.GetValue(NColunas[Colunas[i]]))));
                }


                linha++;
            }
            // Columns are autofitted only after the data is written, so the widths reflect the
            // contents.
            for (int i = 0; i < Colunas.Length; i++)
            {
                letra = RetornaLetra(i);
                ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();
            }

            #region "Grava"

            // Any existing file at FileDir is deleted first, and a failure there is swallowed.
            // SaveAs then writes the active workbook with its default format.
            if (Gravar)
            {
                try
                {
                    if (System.IO.File.Exists(FileDir))
                        System.IO.File.Delete(FileDir);
                }
                catch { }
                excel.ActiveWorkbook.SaveAs(FileDir, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, EXCEL.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                // Marking the workbook saved lets Close run without a prompt. Quitting, dropping
                // the reference and calling GC.Collect let the COM instance be released.
                excel.ActiveWorkbook.Saved = true;

                excel.Workbooks.Close();
                excel.Application.Quit();
                excel.Quit();
                excel = null;
                GC.Collect();
            }
            else
            {
                // Visible was already set from !Gravar; here the workbook simply stays open for
                // the user.
                excel.Visible = true;
            }
            #endregion
        }

        
        /// <summary>
        /// Same layout as the reader overload, but rows come from Data.Rows, and the final headers
        /// are rewritten from Colunas.
        /// </summary>
        public static void ExportarExcell(string Cabecalho, string FileDir, string[] Colunas, DataTable Data, bool Gravar = true)
        {
            
            EXCEL.Application excel = (EXCEL.Application)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));
            EXCEL.Workbook wb = excel.Workbooks.Add(Type.Missing);
            EXCEL.Worksheet ws;
            int linha = 0;
            int linhaver = 3;
            string letra = "";
            Dictionary<string, int> NColunas = new Dictionary<string, int>();

            for (int i = 0; i < Colunas.Length; i++)
            {
                NColunas.Add(Colunas[i], 0);
            }
            excel.Visible = !Gravar;
            ((EXCEL.Worksheet)wb.Worksheets[1]).Name = "Geral";

            ws = (EXCEL.Worksheet)wb.Worksheets[1];

            ((EXCEL.Range)excel.Columns["A:A", Type.Missing]).NumberFormat = "@";
            
            ((EXCEL.Range)ws.Cells[1, 1]).set_Value(Type.Missing, Cabecalho);

            for (int i = 0; i < Data.Columns.Count; i++)
            {
                for (int x = 0; x < Colunas.Length; x++)
                {
                    if (Data.Columns[i].ColumnName.ToUpper() == Colunas[x].ToUpper())
                    {
                        NColunas[Colunas[x]] = i;
                        linha++;
                        // This header is written at column linha, that is, in the DataTable's
                        // column order. It is replaced later in this method.
                        ws.Cells[linhaver, linha] = Data.Columns[i].ColumnName;
                    }
                }
            }
            letra = RetornaLetra(linha - 1);
            excel.get_Range("A" + linhaver, letra + linhaver).Select();
            ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();

            excel.get_Range("A" + linhaver, letra + linhaver).Font.Bold = false;
            excel.get_Range("A" + linhaver, letra + linhaver).Font.Bold = true;

            excel.get_Range("A1", letra + "2").Select();
            excel.get_Range("A1", letra + "2").Merge(Type.Missing);
            excel.get_Range("A1", letra + "2").Font.Bold = true;
            excel.get_Range("A1", letra + "2").Font.Size = 14;
            excel.get_Range("A1", letra + "2").HorizontalAlignment = EXCEL.XlHAlign.xlHAlignCenter;
            linha = linhaver + 1;
           
            // Each row's cells are written in Colunas order, taking values from ItemArray by the
            // matched column index.
            for (int x = 0; x < Data.Rows.Count; x++)
            {
                for (int i = 0; i < Colunas.Length; i++)
                {
                    // The value is written as a string first. If that throws, the raw value is
                    // written instead.
                    try
                    {
                                ((EXCEL.Range)ws.Cells[linha, i + 1]).set_Value(Type.Missing, (Convert.ToString(Data.Rows[x].ItemArray.GetValue(NColunas[Colunas[i]]))));
                    }
                    catch { ((EXCEL.Range)ws.Cells[linha, i + 1]).set_Value(Type.Missing, Data.Rows[x].ItemArray.GetValue(NColunas[Colunas[i]])); }


                }


                linha++;
            }
            for (int i = 0; i < Colunas.Length; i++)
            {
                letra = RetornaLetra(i);
                

                ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();

                // Row 3 is rewritten with the Colunas names in order, each '?' becoming a line
                // break. For example, "Valor?Total" shows on two lines, and the column is then
                // autofitted again for it.
                ws.Cells[3, i + 1] = Colunas[i].Replace('?', '\n');
                ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();
            }

            #region "Grava"

            // Save-or-show step, as in the reader overload.
            if (Gravar)
            {
                try
                {
                    if (System.IO.File.Exists(FileDir))
                        System.IO.File.Delete(FileDir);
                }
                catch { }

                excel.ActiveWorkbook.SaveAs(FileDir, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, EXCEL.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                excel.ActiveWorkbook.Saved = true;

                excel.Workbooks.Close();
                excel.Application.Quit();
                excel.Quit();
                excel = null;
                GC.Collect();
            }
            else
            {
                excel.Visible = true;
            }
            #endregion
        }


        /// <summary>
        /// Returns the reader's field names in ordinal order. It only reads metadata, so the
        /// reader's position is unchanged.
        /// </summary>
        public static List<string> RetornaColunasReader(OleDbDataReader Datr)
        {
            List<string> Colunas = new List<string>();
            for (int i = 0; i < Datr.FieldCount; i++)
            {
                Colunas.Add(Datr.GetName(i));
            }
            return Colunas;
        }

        /// <summary>
        /// Returns the table's column names in column order.
        /// </summary>
        public static List<string> RetornaColunasDataTable(DataTable Datr)
        {
            List<string> Colunas = new List<string>();
            for (int i = 0; i < Datr.Columns.Count; i++)
            {
                Colunas.Add(Datr.Columns[i].ColumnName);
            }
            return Colunas;
        }

        /// <summary>
        /// Exports the grid's root-table columns, headed by their DataMember names. Values are read
        /// through the grid's current row.
        /// </summary>
        public static void ExportarExcell(string Cabecalho, string FileDir, Janus.Windows.GridEX.GridEX Data,bool Gravar=true)
        {

            EXCEL.Application excel = (EXCEL.Application)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));
            EXCEL.Workbook wb = excel.Workbooks.Add(Type.Missing);
            EXCEL.Worksheet ws;
            int linha = 0;
            int linhaver = 3;
            string letra = "";
            Dictionary<string, int> NColunas = new Dictionary<string, int>();
            List<string> ColunasExiste = new List<string>();
            // A DataMember that appears more than once is kept only once, and the index of its
            // first column is used. ColunasExiste keeps the export order.
            for (int i = 0; i < Data.RootTable.Columns.Count; i++)
            {
                if (!NColunas.ContainsKey(Data.RootTable.Columns[i].DataMember))
                {
                    ColunasExiste.Add(Data.RootTable.Columns[i].DataMember);
                    NColunas.Add(Data.RootTable.Columns[i].DataMember, i);
                }



            }


            excel.Visible = !Gravar;
            ((EXCEL.Worksheet)wb.Worksheets[1]).Name = "Geral";

            ws = (EXCEL.Worksheet)wb.Worksheets[1];

            ((EXCEL.Range)excel.Columns["A:A", Type.Missing]).NumberFormat = "@";
                        
            ((EXCEL.Range)ws.Cells[1, 1]).set_Value(Type.Missing, Cabecalho);

            // NColunas keeps the grid column index used for each row below.
            for (int i = 0; i < ColunasExiste.Count; i++)
            {
                // Headers are written left to right, so linha ends equal to the number of exported
                // columns.
                linha++;
                ws.Cells[linhaver, linha] = ColunasExiste[i];
            }


            letra = RetornaLetra(linha - 1);

            excel.get_Range("A" + linhaver, letra + linhaver).Select();
            ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();

            excel.get_Range("A" + linhaver, letra + linhaver).Font.Bold = false;
            excel.get_Range("A" + linhaver, letra + linhaver).Font.Bold = true;

            excel.get_Range("A1", letra + "2").Select();
            excel.get_Range("A1", letra + "2").Merge(Type.Missing);
            excel.get_Range("A1", letra + "2").Font.Bold = true;
            excel.get_Range("A1", letra + "2").Font.Size = 14;
            excel.get_Range("A1", letra + "2").HorizontalAlignment = EXCEL.XlHAlign.xlHAlignCenter;
            linha = linhaver + 1;


            // Setting Data.Row moves the grid's current row so that CurrentRow returns row x.
            // After the loop, the grid is left on its last row.
            for (int x = 0; x < Data.RowCount; x++)
            {
                Data.Row = x;
                for (int i = 0; i < ColunasExiste.Count; i++)
                {
                    
                        ((EXCEL.Range)ws.Cells[linha, i + 1]).set_Value(Type.Missing, Data.CurrentRow.Cells[NColunas[ColunasExiste[i]]].Value);


                }


                linha++;
            }
            // Columns are autofitted once all rows are written.
            for (int i = 0; i < ColunasExiste.Count; i++)
            {
                letra = RetornaLetra(i);
                
                ((EXCEL.Range)excel.Columns[letra + ":" + letra, Type.Missing]).EntireColumn.AutoFit();
            }

            #region "Grava"

            // Save-or-show step as before, except that GC.Collect runs after both branches.
            if (Gravar)
            {
                try
                {
                    if (System.IO.File.Exists(FileDir))
                        System.IO.File.Delete(FileDir);
                }
                catch { }
                excel.ActiveWorkbook.SaveAs(FileDir, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, EXCEL.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                excel.ActiveWorkbook.Saved = true;

                excel.Workbooks.Close();
                excel.Application.Quit();
                excel.Quit();
                excel = null;
            }
            else
            {
                excel.Visible = true;
            }
            // Runs whether the workbook was saved or left open.
            GC.Collect();
            #endregion
        }

        
    }
}
