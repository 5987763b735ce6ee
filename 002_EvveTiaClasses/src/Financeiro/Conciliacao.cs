/*
 * Parses reconciliation records from two file formats into Conciliacao objects. The first is a
 * fixed-width text file, where only lines of type "2" are read. The second is an Xlsx sheet read
 * through the DevExpress spreadsheet API. Both parsers store Data as a dd/MM/yyyy string and also
 * fill Valor, Parcela and NSU. Only the text parser sets NumCartao, Sinal, TotPar and MtvRej, and
 * neither parser sets Realizado.
 */
using DevExpress.Spreadsheet;
using System;
using System.Collections.Generic;
using System.IO;

namespace EvveTia.Classes.Financeiro
{
    public class Conciliacao
    {
        public string Data { get; set; }
        public string NSU { get; set; }
        public string MtvRej { get; set; }
        public string NumCartao { get; set; }
        public string Sinal { get; set; }
        public double Valor { get; set; }
        public int Parcela { get; set; }
        public int TotPar { get; set; }
        public bool Realizado { get; set; }


        /// <summary>
        /// Each field sits at a fixed zero-based offset, so a type-2 line shorter than 98
        /// characters makes Substring throw. An empty line throws at the first Substring(0, 1).
        /// </summary>
        public static List<Conciliacao> ImportaArquivoCielo(string Diretorio)
        {

            StreamReader arq = new StreamReader(Diretorio);

            List<Conciliacao> conciliacoes = new List<Conciliacao>();
            Conciliacao conciliacao = new Conciliacao();
            string linha;
            while ((linha = arq.ReadLine()) != null)
            {
                // The first character is the record type; lines of every other type are skipped.
                if (linha.Substring(0, 1) == "2")
                {
                    conciliacao = new Conciliacao();
                    conciliacao.NumCartao = linha.Substring(18, 19);
                    conciliacao.Data = linha.Substring(37, 8);
                    // Reorders the eight digits from year-month-day into day/month/year, with
                    // slashes between them.
                    conciliacao.Data = conciliacao.Data.Substring(6, 2) + "/" + conciliacao.Data.Substring(4, 2) + "/" +
                                       conciliacao.Data.Substring(0, 4);
                    conciliacao.Sinal = linha.Substring(45, 1);
                    // The 13 digits are an amount in cents. For example, "0000000012345" becomes
                    // 12345 / 100 = 123.45.
                    conciliacao.Valor = Convert.ToDouble(linha.Substring(46, 13)) / 100;
                    conciliacao.Parcela = Convert.ToInt32(linha.Substring(59, 2));
                    conciliacao.TotPar = Convert.ToInt32(linha.Substring(61, 2));
                    conciliacao.MtvRej = linha.Substring(63, 2);
                    conciliacao.NSU = linha.Substring(92, 6);
                    conciliacoes.Add(conciliacao);

                }



            }
            arq.Close();
            return conciliacoes;
        }

        /// <summary>
        /// Reads the first worksheet. Rows 0 to 2 of the used range are skipped, so data starts at
        /// index 3. The fields come from fixed columns: date in 1, amount in 6, NSU in 9 and
        /// installment in 22.
        /// </summary>
        public static List<Conciliacao> ImportaArquivoRede(string Diretorio)
        {
            List<Conciliacao> conciliacoes = new List<Conciliacao>();
            using (Workbook workbook = new Workbook())
            {
                workbook.LoadDocument(Diretorio,DocumentFormat.Xlsx);
                Worksheet ws = workbook.Worksheets[0];
                Range range = ws.GetUsedRange();
                for (int i = 3; i < range.RowCount; i++)
                {
                    Conciliacao conciliacao = new Conciliacao();
                    // Formatting the cell's DateTimeValue gives the same dd/MM/yyyy string that
                    // the text parser builds.
                    conciliacao.Data = range[i, 1].Value.DateTimeValue.ToString("dd/MM/yyyy");
                    // int.Parse throws if the installment cell's text is empty or not a number.
                    conciliacao.Parcela = int.Parse(range[i, 22].Value.TextValue);
                    // The amount is rounded to two decimal places; for example, 10.456 becomes
                    // 10.46.
                    conciliacao.Valor = Math.Round((range[i, 6].Value).NumericValue,2);
                    conciliacao.NSU = range[i, 9].Value.TextValue;
                    conciliacoes.Add(conciliacao);
                }
                // Returning inside the using block still disposes the workbook before the list
                // reaches the caller.
                return conciliacoes;
            }     
        }



    }
}
