/*
 * Imports the first sheet of an .xlsx file into the TEMP table and compares it with stored
 * pre-sales, using one shared _Persistencia instance. ImportarAutorizacoes reads cells A to C of
 * each row, locating them with RetornaLetra. It turns each cell into text with ValorCelula and
 * strips it to digits with LimparCaracteres, then inserts rows whose NSU is not empty.
 * RetornaCritica reads TEMP back, so its results depend on an import having run first. Each import
 * empties TEMP before loading.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Hosting;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace WsPBM.Gerenciadores
{
    public class _Excell
    {
        _Persistencia _persistencia;
        
        public _Excell()
        {
            _persistencia = new _Persistencia();
        }

        /// <summary>
        /// Maps a zero-based column index to its letter by ASCII offset: 0 gives "A" and 2 gives
        /// "C". Only indexes 0 to 25 give a single letter.
        /// </summary>
        private string RetornaLetra(int Numero)
        {
            return Convert.ToString(Convert.ToChar(65 + Numero));
        }

        /// <summary>
        /// Keeps digits plus any character listed in Filtrar and drops everything else; with
        /// Filtrar "" the text "7.891-000" becomes "7891000".
        /// </summary>
        public string LimparCaracteres(string texto, string Filtrar)
        {
            Char[] chars = texto.ToCharArray();
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < chars.Length; i++)
            {
                if (Filtrar.Contains(chars[i]))
                {
                    sb.Append(chars[i]);
                }
                else
                {
                    switch (Convert.ToString(chars[i]))
                    {
                        case "0":
                        case "1":
                        case "2":
                        case "3":
                        case "4":
                        case "5":
                        case "6":
                        case "7":
                        case "8":
                        case "9":
                            sb.Append(chars[i]);
                            break;
                        default:
                            break;
                    }
                }
            }
            return sb.ToString();

        }

        /// <summary>
        /// True only for a non-empty string made entirely of ASCII digits: "123" passes, while
        /// "12a" and "" fail.
        /// </summary>
        public bool IsNumeric(string Texto)
        {
            Regex er = new Regex("[^0-9]");
            return !er.IsMatch(Texto) && Texto != "";
        }

        /// <summary>
        /// Loads the programme's authorisation spreadsheet (.xlsx, first sheet: column A the NSU, B the EAN,
        /// C the authorised quantity) into TEMP (Chave1, Chave2, Chave3), replacing what TEMP held.
        /// Rows whose NSU is not a number (headings) are skipped.
        /// </summary>
        public void ImportarAutorizacoes(string Arquivo)
        {
            // TEMP is emptied before the file is opened, so a file that fails to open still leaves
            // TEMP empty.
            _persistencia.ExeculteNoQuerySR("DELETE FROM TEMP");
            using (SpreadsheetDocument doc = SpreadsheetDocument.Open(Arquivo, false))
            {
                WorkbookPart wb = doc.WorkbookPart;
                Sheet sheet = wb.Workbook.Descendants<Sheet>().First();
                Worksheet ws = ((WorksheetPart)wb.GetPartById(sheet.Id)).Worksheet;
                foreach (Row row in ws.Descendants<Row>())
                {
                    string[] valores = new string[3];
                    for (int i = 0; i < valores.Length; i++)
                    {
                        // Cells are found by their reference, for example "B7" for column index 1
                        // of row 7. A cell missing from a sparse row gives null, which ValorCelula
                        // turns into "".
                        Cell cell = row.Elements<Cell>().FirstOrDefault(c => c.CellReference.Value == RetornaLetra(i) + row.RowIndex.Value);
                        valores[i] = LimparCaracteres(ValorCelula(wb, cell), "");
                    }
                    // The values are already reduced to digits, so this test only requires column
                    // A to hold at least one digit.
                    if (IsNumeric(valores[0]))
                        _persistencia.ExeculteNoQuerySR("INSERT INTO TEMP (Chave1, Chave2, Chave3) VALUES (?, ?, ?)", valores[0], valores[1], valores[2]);
                }
            }
        }

        private static string ValorCelula(WorkbookPart wb, Cell cell)
        {
            // A missing cell gives "", and a cell with no CellValue falls back to its inner text.
            if (cell == null || cell.CellValue == null)
                return cell?.InnerText ?? "";
            string valor = cell.CellValue.Text;
            // A shared-string cell holds an index into the workbook's shared string table, so a
            // value of "3" selects the fourth entry.
            if (cell.DataType != null && cell.DataType.Value == CellValues.SharedString)
                return wb.SharedStringTablePart.SharedStringTable.ElementAt(int.Parse(valor)).InnerText;
            return valor;
        }

        public DataTable RetornaCritica(DateTime DtDe, DateTime DtAte)
        {

            DataTable DT = new DataTable();
            // Returns one row per product of program 1 pre-sales in the period. Vinc is 1 when
            // TEMP holds a matching NSU and EAN with a positive NSU, and 0 otherwise. Each TEMP
            // row whose NSU matches no pre-sale is added with Vinc -1 and zero or empty fields.
            // Dates are written day first to match set dateformat dmy and span whole days, from
            // the start of DtDe to the end of DtAte.
            DT.Load(_persistencia.ExeculteReader("set dateformat dmy; select Numero_Pv,NSU_Pad,NumCupom_Pad,NomeCli_Pv, Ean_PPro,QuantAut_PPro, CASE WHEN CAST(COALESCE(Chave1,'0') as numeric(18,0))>0 THEN 1 ELSE 0 END as Vinc from prevenda " +
                                                                    " inner join PreVenda_IAdicio on NumeroPV_Pad = Numero_Pv " +
                                                                    "inner join PreVenda_PBM  on NumeroPv_Pbm = Numero_Pv " +
                                                                    "inner join PreVenda_Prod on NumeroPv_PPro = Numero_Pv " +
                                                                    " left join TEMP on Chave1 = NSU_Pad  AND Chave2 = Ean_PPro " +
                                                                    " where CodPrograma_Pbm  =1 and Data_Pv between '" + DtDe.ToString("dd/MM/yyyy") + " 00:00:00' AND '" + DtAte.ToString("dd/MM/yyyy") + " 23:59:59'" +

                                                                    " UNION SELECT 0,Chave1,0,'',Chave2,Chave3,-1 from TEMP where Chave1 not IN(Select NSU_Pad from PreVenda_IAdicio)"));

            return DT;
        }
    }
}
