/*
 * Moves tabular data between Excel workbooks, DataTables and a SQL staging table. Three
 * ExportarExcell overloads drive Excel through COM interop to build one sheet from an IDataReader,
 * a DataTable or a Janus GridEX, all with the same layout: a merged bold title in rows 1–2, bold
 * column names in row 3 and data from row 4. RetornaLetra turns column indices into letters for
 * those ranges. ImportarExcell reads key/value pairs through interop, while ImportarTabelaExcel
 * and ImportarColunasTabela query a workbook's first table through OLE DB without starting Excel.
 * InsereNovosPrecos fills DETNEW..TEMP from a three-column DataTable, and
 * CapturaTabelaAlteracoesImportExcel reads that table back, so the insert has to run before the
 * capture.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using Janus.Windows.GridEX;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace EvveTia.Classes.Geral
{
    public static class _Excel
    {
        /// <summary>
        /// Turns a zero-based column index into an Excel column letter by offsetting from 'A' (char
        /// 65). 0 gives "A" and 25 gives "Z". From 26 on, the index is shifted down by 26 and
        /// prefixed with "A", so 26 gives "AA" and 27 gives "AB". Only one- or two-letter names
        /// starting with A come out, so the result holds for indices 0 to 51.
        /// </summary>
        private static string RetornaLetra(int Numero)
        {
            string l = "";
            if (Numero >= 26)
                l = "A" + Convert.ToString(Convert.ToChar(65 + (Numero - 26)));
            else
                l = Convert.ToString(Convert.ToChar(65 + Numero));
            return l;
        }
        /// <summary>
        /// Writes the reader's fields named in Colunas to a new workbook and saves it to FileDir.
        /// Gravar only decides whether Excel is visible while the sheet is filled; the file is
        /// saved and Excel quit in every case. The Read loop consumes the forward-only reader, so
        /// it must be passed before its first row has been read.
        /// </summary>
        public static void ExportarExcell(string Cabecalho, string FileDir, string[] Colunas, IDataReader Data, bool Gravar = true)
        {
            var oExcel = new Microsoft.Office.Interop.Excel.Application();
            var oBook = oExcel.Workbooks.Add();
            var oSheet = oBook.Worksheets[1] as Microsoft.Office.Interop.Excel.Worksheet;
            int col = 0;
            int l = 3;
            string cols;

            // dicionario
            Dictionary<string, int> d = new Dictionary<string, int>();
            // d maps each requested name to the reader ordinal where it was found. Entries start
            // at 0, so a name that matches no field keeps ordinal 0 and its column repeats field
            // 0. Dictionary.Add throws on a repeated key, so Colunas must not hold the same name
            // twice with the same casing.
            for (int i = 0; i < Colunas.Length; i++)
            {
                d.Add(Colunas[i], 0);
            }

            // When Gravar is true, Excel stays hidden; when it is false, the user watches the
            // sheet being filled.
            oExcel.Visible = !Gravar;

            // nome da planilha
            oSheet.Name = "Geral";


            // garante que tudo em texto
            oBook.Worksheets[1].Columns["A:A"].NumberFormat = "@";


            // cabecalho
            oSheet.Cells[1, 1] = Cabecalho;

            // colunas
            for (int i = 0; i < Data.FieldCount; i++)
            {
                // procura se coluna existe
                for (int c = 0; c < Colunas.Length; c++)
                {
                    // The name match ignores case. Header cells follow the order of Colunas, as
                    // data cells do.
                    if (Data.GetName(i).ToUpper() == Colunas[c].ToUpper())
                    {
                        d[Colunas[c]] = i;
                        // col counts the matched names, so after both loops it is the number of
                        // header cells written, and it sets the width of the title and header
                        // ranges below.
                        col++;
                        // grava nome da coluna
                        oSheet.Cells[l, c + 1] = Data.GetName(i);
                    }
                }
            }


            // formatar cabecalho
            cols = RetornaLetra(col - 1);
            // cols is the letter of the last header column. With three matches col is 3,
            // RetornaLetra(2) gives "C", and the header range is A3:C3.
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Select();
            oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Font.Bold = false;
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Font.Bold = true;


            oExcel.get_Range("A1", cols +"2").Select();
            // The title in A1 is merged across rows 1 and 2 up to the last header column (A1:C2
            // for three columns), then made bold, size 14 and centred over that width.
            oExcel.get_Range("A1", cols + "2").Merge();
            oExcel.get_Range("A1", cols + "2").Font.Bold = true;
            oExcel.get_Range("A1", cols + "2").Font.Size = 14;
            oExcel.get_Range("A1", cols + "2").HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter;

            // os dados
            col = l + 1;
            // col is reused as the sheet row counter, starting at row 4 just under the header.
            // Each value is read at the ordinal stored in d and written as text in Colunas order.
            // Convert.ToString turns a DBNull into an empty string, so null fields give blank
            // cells.
            while (Data.Read())
            {
                for (int i = 0; i < Colunas.Length; i++)
                {
                    oSheet.Cells[col, i + 1] = Convert.ToString(Data.GetValue(d[Colunas[i]]));
                }
                col++;
            }

            // acerta automaticamente a celula
            for (int i = 0; i < Colunas.Length; i++)
            {
                // Every exported column is autofitted once the data is in, since widths depend on
                // the longest value. The earlier call only fitted the last column.
                cols = RetornaLetra(i);
                oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();
            }
            // fim


            // salva arquivo
            try
            {
                // Removes any existing file so SaveAs writes to a free path. A failed delete is
                // swallowed, and SaveAs then meets the old file.
                if (System.IO.File.Exists(FileDir))
                    System.IO.File.Delete(FileDir);
            }
            catch { }

            // Save and Close Excel
            oExcel.ActiveWorkbook.SaveAs(FileDir, Type.Missing,
                Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange,
                Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);

            // Marking the workbook as saved keeps Close from asking about unsaved changes.
            // Quitting, dropping the reference and calling GC.Collect let the runtime release the
            // COM wrappers that keep the Excel process tied to this program.
            oExcel.ActiveWorkbook.Saved = true;
            oExcel.Workbooks.Close();
            oExcel.Application.Quit();
            oExcel.Quit();

            oExcel = null;
            GC.Collect();
        }


        /// <summary>
        /// Same layout as the reader overload, but it walks the DataTable rows by index. When
        /// Gravar is false, nothing is saved, FileDir is not used, and the workbook is left open
        /// and visible for the user.
        /// </summary>
        public static void ExportarExcell(string Cabecalho, string FileDir, string[] Colunas, DataTable Data, bool Gravar = true)
        {
            var oExcel = new Microsoft.Office.Interop.Excel.Application();
            var oBook = oExcel.Workbooks.Add();
            var oSheet = oBook.Worksheets[1] as Microsoft.Office.Interop.Excel.Worksheet;
            int col = 0;
            int l = 3;
            string cols;

            // dicionario
            Dictionary<string, int> d = new Dictionary<string, int>();
            for (int i = 0; i < Colunas.Length; i++)
            {
                d.Add(Colunas[i], 0);
            }

            oExcel.Visible = !Gravar;

            // nome da planilha
            oSheet.Name = "Geral";


            // garante que tudo em texto
            oBook.Worksheets[1].Columns["A:A"].NumberFormat = "@";


            // cabecalho
            oSheet.Cells[1, 1] = Cabecalho;

            // colunas
            for (int i = 0; i < Data.Columns.Count; i++)
            {
                // procura se coluna existe
                for (int c = 0; c < Colunas.Length; c++)
                {
                    if (Data.Columns[i].ColumnName.ToUpper() == Colunas[c].ToUpper())
                    {
                        // Header cells here go to the next free column in the order the table's
                        // columns are met, not in Colunas order. Row 3 is rewritten from Colunas
                        // after the data loop.
                        d[Colunas[c]] = i;
                        col++;
                        // grava nome da coluna
                        oSheet.Cells[l, col] = Data.Columns[i].ColumnName;
                    }
                }
            }


            // formatar cabecalho
            cols = RetornaLetra(col - 1);
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Select();
            oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Font.Bold = false;
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Font.Bold = true;


            oExcel.get_Range("A1", cols + "2").Select();
            oExcel.get_Range("A1", cols + "2").Merge();
            oExcel.get_Range("A1", cols + "2").Font.Bold = true;
            oExcel.get_Range("A1", cols + "2").Font.Size = 14;
            oExcel.get_Range("A1", cols + "2").HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter;

            // os dados
            col = l + 1;
            for (int t = 0; t < Data.Rows.Count; t++)
            {
                for (int i = 0; i < Colunas.Length; i++)
                {
                    // ItemArray yields the row's values as an array, and the value at the ordinal
                    // stored in d is converted to text.
                    oSheet.Cells[col, i + 1] = Convert.ToString(Data.Rows[t].ItemArray.GetValue(d[Colunas[i]]));
                }
                col++;
            }

            // acerta automaticamente a celula
            for (int i = 0; i < Colunas.Length; i++)
            {
                cols = RetornaLetra(i);
                oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();

                // Row 3 is overwritten with the Colunas text in Colunas order, with each '?'
                // turned into a line break, so "Preco?Custo" shows on two lines inside one header
                // cell. The column is autofitted again because the header text changed.
                oSheet.Cells[3, i + 1] = Colunas[i].Replace('?', '\n');
                oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();
            }

            // fim
            if (Gravar)
            {
                // salva arquivo
                try
                {
                    if (System.IO.File.Exists(FileDir))
                        System.IO.File.Delete(FileDir);
                }
                catch { }

                // Save and Close Excel
                oExcel.ActiveWorkbook.SaveAs(FileDir, Type.Missing,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);

                // The reader overload runs the same shutdown, but here it happens only in the save
                // branch. In the other branch the Excel instance stays alive.
                oExcel.ActiveWorkbook.Saved = true;
                oExcel.Workbooks.Close();
                oExcel.Application.Quit();
                oExcel.Quit();

                oExcel = null;
                GC.Collect();
            }
            else
            {
                // neste caso deve mostrar o excell
                oExcel.Visible = true;
            }
        }

        /// <summary>
        /// Lists the reader's field names by ordinal, which is the form the Colunas parameter of
        /// ExportarExcell takes.
        /// </summary>
        public static List<string> RetornaColunasReader(IDataReader Datr)
        {
            List<string> retorno = new List<string>();
            for(int t=0; t < Datr.FieldCount;t++)
            {
                retorno.Add(Datr.GetName(t));
            }
            return retorno;
        }
        /// <summary>
        /// Same as RetornaColunasReader, for a DataTable's columns in column order.
        /// </summary>
        public static List<string> RetornaColunasDataTable(DataTable Datr)
        {
            List<string> retorno = new List<string>();
            for (int t = 0; t < Datr.Columns.Count; t++)
            {
                retorno.Add(Datr.Columns[t].ColumnName);
            }
            return retorno;
        }

        /// <summary>
        /// Exports whatever the grid's root table binds to. The sheet columns are the distinct
        /// DataMember names of RootTable in grid order, and row 3 shows those DataMember names.
        /// Excel stays hidden while it is filled, whatever Gravar is, and is only shown when Gravar
        /// is false.
        /// </summary>
        public static void ExportarExcell(string Cabecalho, string FileDir, Janus.Windows.GridEX.GridEX Data, bool Gravar = true)
        {
            var oExcel = new Microsoft.Office.Interop.Excel.Application();
            var oBook = oExcel.Workbooks.Add();
            var oSheet = oBook.Worksheets[1] as Microsoft.Office.Interop.Excel.Worksheet;
            int col = 0;
            int l = 3;
            string cols;

            // dicionario
            Dictionary<string, int> d = new Dictionary<string, int>();
            // cp fixes the column order of the sheet, while d gives, for each entry of cp, the
            // grid column index whose cells are read.
            List<string> cp = new List<string>();

            for (int i =0; i < Data.RootTable.Columns.Count; i++)
            {
                // Grid columns bound to the same DataMember are exported once. Cells are read
                // from the first grid column bound to it.
                if (!(d.ContainsKey(Data.RootTable.Columns[i].DataMember)))
                {
                    cp.Add(Data.RootTable.Columns[i].DataMember);
                    d.Add(Data.RootTable.Columns[i].DataMember, i);
                }
            }
           
            oExcel.Visible = false;

            // nome da planilha
            oSheet.Name = "Geral";


            // garante que tudo em texto
            oBook.Worksheets[1].Columns["A:A"].NumberFormat = "@";


            // cabecalho
            oSheet.Cells[1, 1] = Cabecalho;

            // colunas
            for (int i = 0; i < cp.Count; i++)
            {
                // Header cells fill columns A onward with no gaps, so col ends equal to cp.Count.
                col++;
                // grava nome da coluna
                oSheet.Cells[l, col] = cp[i];
            }


            // formatar cabecalho
            cols = RetornaLetra(col - 1);
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Select();
            oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Font.Bold = false;
            oExcel.get_Range("A" + l.ToString(), cols + l.ToString()).Font.Bold = true;


            oExcel.get_Range("A1", cols + "2").Select();
            oExcel.get_Range("A1", cols + "2").Merge();
            oExcel.get_Range("A1", cols + "2").Font.Bold = true;
            oExcel.get_Range("A1", cols + "2").Font.Size = 14;
            oExcel.get_Range("A1", cols + "2").HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter;

            // os dados
            col = l + 1;
            for (int t = 0; t < Data.RowCount; t++)
            {
                // Setting Data.Row moves the grid's current row to t so that CurrentRow can be
                // read. As a result, the grid's current row after the export is the last row read.
                Data.Row = t;
                for (int i = 0; i < cp.Count; i++)
                {
                    // Cell values go to Excel as they are, without converting them to text as the
                    // other two overloads do.
                    oSheet.Cells[col, i + 1] = Data.CurrentRow.Cells[d[cp[i]]].Value;
                }
                col++;
            }

            // acerta automaticamente a celula
            for (int i = 0; i < cp.Count; i++)
            {
                cols = RetornaLetra(i);
                oExcel.Columns[cols + ":" + cols, Type.Missing].EntireColumn.AutoFit();
            }

            // fim
            if (Gravar)
            {
                // salva arquivo
                try
                {
                    if (System.IO.File.Exists(FileDir))
                        System.IO.File.Delete(FileDir);
                }
                catch { }

                // Save and Close Excel
                oExcel.ActiveWorkbook.SaveAs(FileDir, Type.Missing,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);

                oExcel.ActiveWorkbook.Saved = true;
                oExcel.Workbooks.Close();
                oExcel.Application.Quit();
                oExcel.Quit();

                oExcel = null;
            }
            else
            {
                // neste caso deve mostrar o excell
                oExcel.Visible = true;
            }
            // Runs in both branches, including when the workbook is left open and visible.
            GC.Collect();

        }




        /// <summary>
        /// Finds a header row by the Coluna1 text in column A, locates the Colunas2 column in that
        /// row, and returns one String2D per data row below it. Chave comes from column A and
        /// Valor1 from the Colunas2 column. An empty list comes back when either header is missing.
        /// </summary>
        public static List<String2D> ImportarExcell(string Coluna1, string Colunas2, string FileDir)
        {
            List<String2D> ret = new List<String2D>();
            var oExcel = new Microsoft.Office.Interop.Excel.Application();
            // The blank workbook added here stays open next to FileDir's, which is why the end
            // closes the active workbook and then the remaining ones.
            var oBook = oExcel.Workbooks.Add();
            Microsoft.Office.Interop.Excel.Worksheet oSheet = null;

            int LinhaInicio = 0;
            int ColInicio = 0;
            int ColStart = 0;
            int linha = 1;

            oExcel.Workbooks.Open(FileDir, Type.Missing,Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                        Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                        Type.Missing, Type.Missing, Type.Missing);

            // Worksheets belongs to the active workbook, which after Open is FileDir's. In the
            // scan below, Convert.ToString gives "" for an empty cell. The loop therefore goes on
            // while column A of the current row or the next one holds text, and it stops at two
            // empty rows in a row. A header below such a gap is never found.
            oSheet = oExcel.Worksheets[1];
            // loop sobre as linhas da planilha ate duas linhas vazias seguidas
            while (LinhaInicio <= 0 & (Convert.ToString(oSheet.Cells[linha, 1].Value) != "" | Convert.ToString(oSheet.Cells[linha + 1, 1].Value) != ""))
            {
                // The first row whose column A equals Coluna1 exactly, with case sensitivity,
                // becomes the header row.
                if (Convert.ToString(oSheet.Cells[linha,1].Value) == Coluna1)
                {
                    LinhaInicio = linha;
                    break;
                }
                linha++;
            }

            // Closes the workbooks and quits Excel before returning when no header row is found.
            if (LinhaInicio == 0)
            {
                oExcel.Workbooks.Close();
                oExcel.Quit();
                return ret;
            }

            // procura os campos na linha do cabecalho
            for(int cel=1;cel <15; cel++)
            {
                // Only columns 1 to 14 (A to N) of the header row are searched. A name that
                // repeats ends at its rightmost cell because later matches overwrite. ColStart is
                // at least 1, since Coluna1 sits in column A of this row.
                if (Convert.ToString(oSheet.Cells[LinhaInicio, cel].Value) == Colunas2)
                    ColInicio = cel;

                if (Convert.ToString(oSheet.Cells[LinhaInicio, cel].Value) == Coluna1)
                    ColStart = cel;
            }

            // Without a Colunas2 column there is nothing to pair with the keys, so Excel is shut
            // down and the empty list is returned.
            if (ColInicio == 0)
            {
                oExcel.Workbooks.Close();
                oExcel.Quit();
                return ret;
            }


            // acessa as linhas
            linha = LinhaInicio + 1;

            // An empty cell's Value is null, so reading stops at the first row whose ColStart cell
            // is empty. With the header in row 5 and data in rows 6–8, the loop stops at row 9 and
            // returns three items. Values are assigned as Excel returns them, without conversion.
            while (oSheet.Cells[linha, ColStart].Value != null)
            {
                ret.Add(new String2D { Chave = oSheet.Cells[linha, 1].Value, Valor1 = oSheet.Cells[linha, ColInicio].Value });
                linha++;
            }

            // finaliza
            oExcel.ActiveWorkbook.Close();
            // Closes the blank workbook that is still open after the active one was closed.
            oExcel.Workbooks.Close();
            oExcel.Application.Quit();
            oExcel.Quit();

            return ret;

        }

        /// <summary>
        /// Reads every row of the workbook's first table through OLE DB, so Excel is not started.
        /// With HDR=YES the first sheet row supplies the DataTable's column names, and the data
        /// starts from the second row.
        /// </summary>
        public static DataTable ImportarTabelaExcel(string diretorio, int linha)
        {
            
            DataTable saida = new DataTable();
            // verifica extenção
            string extensao = Path.GetExtension(diretorio);
            // The provider is chosen by an exact, case-sensitive extension match: ".xls" uses Jet
            // 4.0 with Excel 8.0, and ".xlsx" uses ACE 12.0 with Excel 12.0 Xml. Any other
            // extension, including ".XLSX", leaves the connection string empty.
            string conexao = "";
            
            // conectar
            if (extensao == ".xls")
            {
                conexao = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source =" + diretorio + "; Extended Properties = 'Excel 8.0;HDR=YES'";
            }else if(extensao == ".xlsx")
            {
                conexao = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source =" + diretorio +  "; Extended Properties = 'Excel 12.0 Xml;HDR=YES'";
            }
            OleDbConnection connection = new OleDbConnection(conexao);
            OleDbCommand Comando = new OleDbCommand();
            OleDbDataAdapter adaptador = new OleDbDataAdapter();
            Comando.Connection = connection;

            // abre conexão
            connection.Open();
            // recebe o nome da tabela para pesquisar colunas
            DataTable source = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, null);
            // Only the first entry of the schema's Tables list is queried; any other sheet in the
            // workbook is ignored.
            string blah = source.Rows[0]["TABLE_NAME"].ToString();
            connection.Close();

            // Inicia commando e traz toda a planilha
            //  ele interpreta a linha 1 como nome de colunas, por isso que aqui para traz as colunas
            connection.Open();
            Comando.CommandText = "SELECT * FROM [" + blah + "]";
            adaptador.SelectCommand = Comando;
            adaptador.Fill(saida);
            connection.Close();
            return saida;
        }

        /// <summary>
        /// Uses the same connection and table lookup as ImportarTabelaExcel but selects only the
        /// named columns. These must match header cells of the first row, and colunas needs at
        /// least one name.
        /// </summary>
        public static DataTable ImportarColunasTabela(string diretorio, List<string> colunas)
        {
            DataTable saida = new DataTable();
            // verifica extenção
            string extensao = Path.GetExtension(diretorio);
            string conexao = "";

            // conectar
            if (extensao == ".xls")
            {
                conexao = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source =" + diretorio + "; Extended Properties = 'Excel 8.0;HDR=YES'";
            }
            else if (extensao == ".xlsx")
            {
                conexao = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source =" + diretorio + "; Extended Properties = 'Excel 12.0 Xml;HDR=YES'";
            }
            OleDbConnection connection = new OleDbConnection(conexao);
            OleDbCommand Comando = new OleDbCommand();
            OleDbDataAdapter adaptador = new OleDbDataAdapter();
            Comando.Connection = connection;

            // abre conexão
            connection.Open();
            // recebe o nome da tabela para pesquisar colunas
            DataTable source = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, null);
            string blah = source.Rows[0]["TABLE_NAME"].ToString();
            connection.Close();


            // busca apenas as colunas que realmente vou usar
            connection.Open();
            // Each name is bracket-quoted with any ']' doubled, and the trailing comma is then
            // removed. ["Cod", "A]B"] gives "SELECT [Cod],[A]]B]", to which the FROM clause is
            // added.
            string select = "SELECT ";
            foreach(string s in colunas)
            { select = select + "[" + s.Replace("]", "]]") + "],"; }
            select = select.Remove(select.Length - 1);

            // consulta SQL
            select = select + " FROM [" + blah + "]";


            // inicia comando e traz toda a planilha
            //  ele interpreta a linha 1 como nome de colunas, por isso que aqui para traz as colunas
            Comando.CommandText = select;
            adaptador.SelectCommand = Comando;
            adaptador.Fill(saida);
            connection.Close();
            return saida;
        }

        // valores numericos vao como estao, os demais como texto escapado
        private static string ValorSql(object valor)
        {
            string texto = Convert.ToString(valor);
            // Text that is a plain decimal number, with optional sign, fraction, exponent and
            // surrounding spaces, is returned unquoted, so "12.5", "-3" and "1e3" pass as they
            // are. Anything else, including "" and "1,5", is wrapped in single quotes with inner
            // quotes doubled, so d'agua becomes 'd''agua'.
            if (Regex.IsMatch(texto, @"^\s*[-+]?[0-9]*\.?[0-9]+([eE][-+]?[0-9]+)?\s*$"))
                return texto;
            return "'" + texto.Replace("'", "''") + "'";
        }

        /// <summary>
        /// Replaces the contents of DETNEW..TEMP with the first three columns of tabela, which must
        /// have at least three columns. Column 0 is always inserted as quoted text. Columns 1 and 2
        /// have commas turned into dots and then go through ValorSql, so "1,5" is inserted as the
        /// number 1.5. "1.234,56" becomes "1.234.56", fails the numeric pattern and is inserted as
        /// text.
        /// </summary>
        public static void InsereNovosPrecos(DataTable tabela)
        {
            var DB = new DataBaseHelper();
            DB.LimparParametros();
            // zera tabela temporaria
            string sql = "TRUNCATE TABLE DETNEW..TEMP";
            // Emptying TEMP first means it holds only this import when
            // CapturaTabelaAlteracoesImportExcel reads it back.
            DB.ExecuteNonQuery(sql);

            // insere
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO DETNEW..TEMP ([Chave], [Chave2], [Chave3]) VALUES ");

            int n = 0;
            foreach (DataRow dr in tabela.Rows)
            {
                // Each tuple ends with a comma, which is cut off before the statement is executed.
                sb.Append(string.Format("({0}, {1},{2}),", "'" + Convert.ToString(dr[0]).Replace("'", "''") + "'", ValorSql(dr[1].ToString().Replace(',', '.')), ValorSql(dr[2].ToString().Replace(',', '.'))));
                n++;
                // Every 1000 tuples the statement is sent and the builder restarts with the INSERT
                // prefix, so no statement carries more than 1000 rows. With 2500 rows, batches go
                // at n=1000 and n=2000, and the last 500 rows are sent after the loop.
                if (n % 1000 == 0)
                {
                    DB.ExecuteNonQuery(sb.ToString().Remove(sb.Length - 1, 1));
                    sb.Clear();
                    sb.Append("INSERT INTO DETNEW..TEMP ([Chave], [Chave2], [Chave3]) VALUES ");
                }
            }

            //remove breaker da insert
            if (n % 1000 != 0)
            {
                // A remainder is sent only when n is not a multiple of 1000. With exactly 2000
                // rows the builder holds just the prefix and nothing more runs. An empty tabela
                // inserts nothing, leaving TEMP truncated.
                sql = sb.ToString().Remove(sb.Length - 1, 1);
                DB.ExecuteNonQuery(sql);
            }
        }

        /// <summary>
        /// Reads DETNEW..TEMP back into a typed table: CodBarra as string, and PrecoCusto and
        /// PrecoFabrica as decimal, named by the aliases in the query. Any exception yields a
        /// DataTable with no columns, which a caller can tell apart from the typed, empty table
        /// returned when TEMP has no rows.
        /// </summary>
        public static DataTable CapturaTabelaAlteracoesImportExcel()
        {
            try
            {
                DataTable Saida = new DataTable();
                Saida.Columns.Add("CodBarra", typeof(string));
                Saida.Columns.Add("PrecoCusto", typeof(decimal));
                Saida.Columns.Add("PrecoFabrica", typeof(decimal));

                // RECEBE TABELA DO BANCO
                DataTable Tabela = new DataTable();
                string Criterio = string.Format("SELECT Chave AS CodBarra, Chave2 AS PrecoCusto, Chave3 AS PrecoFabrica FROM DETNEW..TEMP");

                Tabela.Load(DAL.GetDataReader(CommandSql.Select(Criterio)));

                // ajusta valores e transportas
                foreach (DataRow row in Tabela.Rows)
                {
                    DataRow RowSaida = Saida.NewRow();
                    RowSaida["CodBarra"] = row["CodBarra"].ToString();
                    RowSaida["PrecoCusto"] = row["PrecoCusto"].ToDecimal();
                    RowSaida["PrecoFabrica"] = row["PrecoFabrica"].ToDecimal();
                    Saida.Rows.Add(RowSaida);
                }
                return Saida;

            }catch(Exception)
            {
                return new DataTable();
            }
        }


        public static DataTable CapturaTabelaAlteracoesImportExcel(bool PrecosBase)
        {
            try
            {
                DataTable Saida = new DataTable();
                Saida.Columns.Add("CodProduto", typeof(UInt64));
                Saida.Columns.Add("DescricaoProduto", typeof(string));
                Saida.Columns.Add("DescricaoPrecificacao", typeof(string));
                Saida.Columns.Add("DescricaoLinha", typeof(string));
                Saida.Columns.Add("DescricaoGrupo", typeof(string));

                Saida.Columns.Add("NovoPC", typeof(double));
                Saida.Columns.Add("PrecoCusto", typeof(double));
                Saida.Columns.Add("NovoPF", typeof(double));
                Saida.Columns.Add("PrecoFabrica", typeof(double));

                // ajusta valores e transportas
                foreach (DataRow row in Saida.Rows)
                {
                    
                    // verifica preço base
                    string PrecoBase = row["PrecoReferencia"].ToString();
                    decimal MargemLucro = decimal.Zero;
                    decimal MargemLucro2 = decimal.Zero;
                    decimal MargemLucro3 = decimal.Zero;
                    decimal MargemLucro4 = decimal.Zero;

                    decimal Venda = row["PrecoVenda"].ToDecimal();

                    // Suggested prices 2–4 start as the current prices 2–4 and are replaced below
                    // only when the matching margin is above zero.
                    row["Venda2Sugerido"] = row["PrecoVenda2"];
                    row["Venda3Sugerido"] = row["PrecoVenda3"];
                    row["Venda4Sugerido"] = row["PrecoVenda4"];


                    // ajuste preço base
                    decimal PrecoAux = PrecoBase == "PrecoMaximo" ? Convert.ToDecimal(row["NovoPM"]) : Convert.ToDecimal(row["NovoPF"]);


                    if (row["TipoMargem"].ToString() == "V")
                    {
                        
                        // CALCULA APENAS SE PRECO DE BASE IGUAL A MAIOR QUE 0
                        decimal Diferenca = ((row["PrecoVenda"].ToDecimal() - row[row["PrecoReferencia"].ToString()].ToDecimal()) * (PrecoBase == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);

                        // Margins are derived only when PrecoAux is above zero. Otherwise they
                        // stay 0, and the suggested prices keep the current ones.
                        if (PrecoAux > decimal.Zero)
                        {
                            // COMPARAR PARA MANTER O SINAL
                            decimal PrecoBaseAux = row[row["PrecoReferencia"].ToString()].ToDecimal();
                            

                            // CALCULA TABELA 1
                            MargemLucro = (Diferenca / PrecoBaseAux * 100).RoundDecimal(2);

                            // Margins 2–4 use the same percentage formula on PrecoVenda2–4, first
                            // in double and then as decimal, and only for prices above zero.
                            // PrecoVenda2 of 11 against a reference of 10 gives 10.
                            if (Convert.ToDouble(row["PrecoVenda2"]) > 0)
                                MargemLucro2 = ((Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda2"]) - Convert.ToDouble(PrecoBaseAux)) * (PrecoBase == "PrecoMaximo" ? -1 : 1))) / PrecoBaseAux * 100).RoundDecimal(2);

                            if (Convert.ToDouble(row["PrecoVenda3"]) > 0)
                                MargemLucro3 = ((Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda3"]) - Convert.ToDouble(PrecoBaseAux)) * (PrecoBase == "PrecoMaximo" ? -1 : 1))) / PrecoBaseAux * 100).RoundDecimal(2);

                            if (Convert.ToDouble(row["PrecoVenda4"]) > 0)
                                MargemLucro4 = ((Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda4"]) - Convert.ToDouble(PrecoBaseAux)) * (PrecoBase == "PrecoMaximo" ? -1 : 1))) / PrecoBaseAux * 100).RoundDecimal(2);

                        }
                    }
                    else
                    {
                        // Outside TipoMargem "V", the margins stored on the row are used as they
                        // are.
                        MargemLucro = Convert.ToDecimal(row["MargemLucro"]);
                        MargemLucro2 = Convert.ToDecimal(row["MargemLucro2"]);
                        MargemLucro3 = Convert.ToDecimal(row["MargemLucro3"]);
                        MargemLucro4 = Convert.ToDecimal(row["MargemLucro4"]);
                    }

                    // USANDO PERCENTUAL --------------------------
                    row["NovoPV"] = (PrecoAux + ((MargemLucro / 100) * PrecoAux * (PrecoBase == "PrecoMaximo" ? -1 : 1))).RoundDecimal(2);

                    // NovoPV above applies MargemLucro to PrecoAux and subtracts it under
                    // PrecoMaximo: PrecoAux 11 with margin 20 gives 11 + 2.2 = 13.2, or 8.8 under
                    // PrecoMaximo. Suggested prices 2–4 follow the same rule for positive margins,
                    // and NovoPV is finally lowered to NovoPM whenever it exceeds it.
                    if (MargemLucro2 > decimal.Zero)
                        row["Venda2Sugerido"] = (PrecoAux + ((MargemLucro2 / 100) * PrecoAux * (PrecoBase == "PrecoMaximo" ? -1 : 1))).RoundDecimal(2);

                    if (MargemLucro3 > decimal.Zero)
                        row["Venda3Sugerido"] = (PrecoAux + ((MargemLucro3 / 100) * PrecoAux * (PrecoBase == "PrecoMaximo" ? -1 : 1))).RoundDecimal(2);

                    if (MargemLucro4 > decimal.Zero)
                        row["Venda4Sugerido"] = (PrecoAux + ((MargemLucro4 / 100) * PrecoAux * (PrecoBase == "PrecoMaximo" ? -1 : 1))).RoundDecimal(2);


                    //--------------FIM PARTE QUE SOBRE PRECO DE VENDA -------

                    if (Convert.ToDecimal(row["NovoPM"]) < Convert.ToDecimal(row["NovoPV"]))
                        row["NovoPV"] = Convert.ToDecimal(row["NovoPM"]).RoundDecimal(2);


                }
                return Saida;

            }
            catch (Exception)
            {
                // As in the parameterless overload, a failure returns a DataTable with no columns
                // rather than the typed one.
                return new DataTable();
            }
        }

    }
}
