/*
 * Exports a report using values from a command-line style argument array. args[0] is a report
 * layout file, args[1] is the output file, and args[2] through args[30] are values for the
 * report's parameters. GenerateReport copies args[1] onward into the static Program.parametroN
 * fields, then calls createReport. createReport loads the layout, writes those fields into the
 * report's parameters by position, and exports in the format named by the output file's extension.
 * The static fields are the only link between the two methods, so they must be filled before
 * createReport runs. Failures never escape GenerateReport; they come back as a message plus an
 * error code through the ref argument.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraReports.UI;

namespace MeldeVo
{
    static partial class Program
    {
        /// <summary>
        /// These fields hold args[11] through args[30] for the current call. Every call that gets
        /// past args[1] overwrites each of them, so no value survives from an earlier report.
        /// createReport reads them into report parameters 9 through 28.
        /// </summary>
        public static string parametro11 = "";
        public static string parametro12 = "";
        public static string parametro13 = "";
        public static string parametro14 = "";
        public static string parametro15 = "";
        public static string parametro16 = "";
        public static string parametro17 = "";
        public static string parametro18 = "";
        public static string parametro19 = "";
        public static string parametro20 = "";
        public static string parametro21 = "";
        public static string parametro22 = "";
        public static string parametro23 = "";
        public static string parametro24 = "";
        public static string parametro25 = "";
        public static string parametro26 = "";
        public static string parametro27 = "";
        public static string parametro28 = "";
        public static string parametro29 = "";
        public static string parametro30 = "";
    }

    public class Report
    {
        /// <summary>
        /// Returns a message and sets codigoErro. On success both are a single space, not an empty
        /// string, so callers must test for " ". args must hold at least the layout path and the
        /// output path; any missing trailing arguments become "".
        /// </summary>
        public string GenerateReport(string[] args, ref string codigoErro)
        {
            try
            {
                // This is read first, so an args array shorter than two throws
                // IndexOutOfRangeException here, before any field changes. A null args throws
                // NullReferenceException instead and ends in the ERRO_ branch.
                Program.parametro1 = args[1];
                // Each later argument is optional. For an args of length 3, parametro2 gets
                // args[2] and parametro3 through parametro30 become "". createReport then writes
                // those empty strings over the matching report parameters, replacing any defaults
                // saved in the layout.
                Program.parametro2 = (args.Length > 2) ? args[2] : "";
                Program.parametro3 = (args.Length > 3) ? args[3] : "";
                Program.parametro4 = (args.Length > 4) ? args[4] : "";
                Program.parametro5 = (args.Length > 5) ? args[5] : "";
                Program.parametro6 = (args.Length > 6) ? args[6] : "";
                Program.parametro7 = (args.Length > 7) ? args[7] : "";
                Program.parametro8 = (args.Length > 8) ? args[8] : "";
                Program.parametro9 = (args.Length > 9) ? args[9] : "";
                Program.parametro10 = (args.Length > 10) ? args[10] : "";
                Program.parametro11 = (args.Length > 11) ? args[11] : "";
                Program.parametro12 = (args.Length > 12) ? args[12] : "";
                Program.parametro13 = (args.Length > 13) ? args[13] : "";
                Program.parametro14 = (args.Length > 14) ? args[14] : "";
                Program.parametro15 = (args.Length > 15) ? args[15] : "";
                Program.parametro16 = (args.Length > 16) ? args[16] : "";
                Program.parametro17 = (args.Length > 17) ? args[17] : "";
                Program.parametro18 = (args.Length > 18) ? args[18] : "";
                Program.parametro19 = (args.Length > 19) ? args[19] : "";
                Program.parametro20 = (args.Length > 20) ? args[20] : "";
                Program.parametro21 = (args.Length > 21) ? args[21] : "";
                Program.parametro22 = (args.Length > 22) ? args[22] : "";
                Program.parametro23 = (args.Length > 23) ? args[23] : "";
                Program.parametro24 = (args.Length > 24) ? args[24] : "";
                Program.parametro25 = (args.Length > 25) ? args[25] : "";
                Program.parametro26 = (args.Length > 26) ? args[26] : "";
                Program.parametro27 = (args.Length > 27) ? args[27] : "";
                Program.parametro28 = (args.Length > 28) ? args[28] : "";
                Program.parametro29 = (args.Length > 29) ? args[29] : "";
                Program.parametro30 = (args.Length > 30) ? args[30] : "";
                // args[0] goes straight to createReport as the layout file path and is never
                // stored in the static fields.
                this.createReport(args[0]);
            }
            catch (IndexOutOfRangeException ouEx)
            {
                // This catches an IndexOutOfRangeException from anywhere in the try, including one
                // rethrown by createReport. Its HResult is negative and is formatted as a signed
                // int, so the code reads PARAMETROS_ followed by a minus sign and digits.
                codigoErro = "PARAMETROS_" + ouEx.HResult.ToString();
                return "Erro ao ler os parâmetros enviados.";
            }
            catch (Exception ex)
            {
                // Every other failure lands here, including the NotSupportedException for an
                // unknown extension and errors while loading or exporting. The exception's message
                // text is handed back to the caller.
                codigoErro = "ERRO_" + ex.HResult.ToString();
                return "Erro: " + ex.Message;
            }
            // This is reached only when createReport returned without throwing, meaning one of the
            // export calls completed.
            codigoErro = " ";
            return " ";
        }

        /// <summary>
        /// Ignores args and returns fixed values. It leaves the static fields untouched and neither
        /// loads nor exports anything.
        /// </summary>
        public string teste(string[] args, ref string codigoErro)
        {
            codigoErro = "Teste";
            return "Teste";
        }

        /// <summary>
        /// Loads the layout at caminho and exports it to the path in Program.parametro1. It relies
        /// on GenerateReport having filled every static field first.
        /// </summary>
        private void createReport(string caminho)
        {

            try
            {
                // Whatever this load throws reaches the catch below and is rethrown to
                // GenerateReport.
                XtraReport report = XtraReport.FromFile(caminho, true);

                // Report parameters are matched by position, not by name: parameter i gets
                // parametroN with N = i + 2. So args[2] fills parameter 0 and args[30] fills
                // parameter 28. A layout with more than 29 parameters keeps its saved values past
                // index 28, and a layout with fewer simply skips the spare fields.
                if (report.Parameters.Count > 0)
                {
                    report.Parameters[0].Value = Program.parametro2;
                    report.Parameters[0].Visible = false;
                }
                if (report.Parameters.Count > 1)
                {
                    report.Parameters[1].Value = Program.parametro3;
                    report.Parameters[1].Visible = false;
                }
                if (report.Parameters.Count > 2)
                {
                    report.Parameters[2].Value = Program.parametro4;
                    report.Parameters[2].Visible = false;
                }
                if (report.Parameters.Count > 3)
                {
                    report.Parameters[3].Value = Program.parametro5;
                    report.Parameters[3].Visible = false;
                }
                if (report.Parameters.Count > 4)
                {
                    report.Parameters[4].Value = Program.parametro6;
                    report.Parameters[4].Visible = false;
                }
                if (report.Parameters.Count > 5)
                {
                    report.Parameters[5].Value = Program.parametro7;
                    report.Parameters[5].Visible = false;
                }
                if (report.Parameters.Count > 6)
                {
                    report.Parameters[6].Value = Program.parametro8;
                    report.Parameters[6].Visible = false;
                }
                if (report.Parameters.Count > 7)
                {
                    report.Parameters[7].Value = Program.parametro9;
                    report.Parameters[7].Visible = false;
                }
                if (report.Parameters.Count > 8)
                {
                    report.Parameters[8].Value = Program.parametro10;
                    report.Parameters[8].Visible = false;
                }
                if (report.Parameters.Count > 9)
                {
                    report.Parameters[9].Value = Program.parametro11;
                    report.Parameters[9].Visible = false;
                }
                if (report.Parameters.Count > 10)
                {
                    report.Parameters[10].Value = Program.parametro12;
                    report.Parameters[10].Visible = false;
                }
                if (report.Parameters.Count > 11)
                {
                    report.Parameters[11].Value = Program.parametro13;
                    report.Parameters[11].Visible = false;
                }
                if (report.Parameters.Count > 12)
                {
                    report.Parameters[12].Value = Program.parametro14;
                    report.Parameters[12].Visible = false;
                }
                if (report.Parameters.Count > 13)
                {
                    report.Parameters[13].Value = Program.parametro15;
                    report.Parameters[13].Visible = false;
                }
                if (report.Parameters.Count > 14)
                {
                    report.Parameters[14].Value = Program.parametro16;
                    report.Parameters[14].Visible = false;
                }
                if (report.Parameters.Count > 15)
                {
                    report.Parameters[15].Value = Program.parametro17;
                    report.Parameters[15].Visible = false;
                }
                if (report.Parameters.Count > 16)
                {
                    report.Parameters[16].Value = Program.parametro18;
                    report.Parameters[16].Visible = false;
                }
                if (report.Parameters.Count > 17)
                {
                    report.Parameters[17].Value = Program.parametro19;
                    report.Parameters[17].Visible = false;
                }
                if (report.Parameters.Count > 18)
                {
                    report.Parameters[18].Value = Program.parametro20;
                    report.Parameters[18].Visible = false;
                }
                if (report.Parameters.Count > 19)
                {
                    report.Parameters[19].Value = Program.parametro21;
                    report.Parameters[19].Visible = false;
                }
                if (report.Parameters.Count > 20)
                {
                    report.Parameters[20].Value = Program.parametro22;
                    report.Parameters[20].Visible = false;
                }
                if (report.Parameters.Count > 21)
                {
                    report.Parameters[21].Value = Program.parametro23;
                    report.Parameters[21].Visible = false;
                }
                if (report.Parameters.Count > 22)
                {
                    report.Parameters[22].Value = Program.parametro24;
                    report.Parameters[22].Visible = false;
                }
                if (report.Parameters.Count > 23)
                {
                    report.Parameters[23].Value = Program.parametro25;
                    report.Parameters[23].Visible = false;
                }
                if (report.Parameters.Count > 24)
                {
                    report.Parameters[24].Value = Program.parametro26;
                    report.Parameters[24].Visible = false;
                }
                if (report.Parameters.Count > 25)
                {
                    report.Parameters[25].Value = Program.parametro27;
                    report.Parameters[25].Visible = false;
                }
                if (report.Parameters.Count > 26)
                {
                    report.Parameters[26].Value = Program.parametro28;
                    report.Parameters[26].Visible = false;
                }
                if (report.Parameters.Count > 27)
                {
                    report.Parameters[27].Value = Program.parametro29;
                    report.Parameters[27].Visible = false;
                }
                if (report.Parameters.Count > 28)
                {
                    report.Parameters[28].Value = Program.parametro30;
                    report.Parameters[28].Visible = false;
                }

                // With RequestParameters off and each filled parameter hidden, the report uses the
                // assigned values instead of asking the user for them.
                report.RequestParameters = false;
                if (report.Parameters.Count > 0)
                {
                    report.Parameters[0].Visible = false;
                }
                // The export format depends only on the output file's extension. A path with no
                // extension gives "" and matches no branch, which is reported as an error.
                string extensao = System.IO.Path.GetExtension(Program.parametro1);

                // ToLower makes the match case-insensitive, so "OUT.PDF" takes the PDF branch.
                // Only the last extension counts, so "a.tar.pdf" is also PDF, while ".htm" or
                // ".jpeg" fall through to the error.
                if (extensao.ToLower() == ".csv")
                {
                    report.ExportToCsv(Program.parametro1);
                }
                else if (extensao.ToLower() == ".docx")
                {
                    report.ExportToDocx(Program.parametro1);
                }
                else if (extensao.ToLower() == ".html")
                {
                    report.ExportToHtml(Program.parametro1);
                }
                else if (extensao.ToLower() == ".png")
                {
                    // .png is the only image extension accepted, and ExportToImage is given just
                    // the path with no explicit format options.
                    report.ExportToImage(Program.parametro1);
                }
                else if (extensao.ToLower() == ".pdf")
                {
                    report.ExportToPdf(Program.parametro1);
                }
                else if (extensao.ToLower() == ".rtf")
                {
                    report.ExportToRtf(Program.parametro1);
                }
                else if (extensao.ToLower() == ".txt")
                {
                    report.ExportToText(Program.parametro1);
                }
                else if (extensao.ToLower() == ".xls")
                {
                    report.ExportToXls(Program.parametro1);
                }
                else if (extensao.ToLower() == ".xlsx")
                {
                    report.ExportToXlsx(Program.parametro1);
                }
                else
                {
                    // No exporter for this extension: GenerateReport returns its "ERRO_" values.
                    throw new NotSupportedException("Extensão de arquivo não suportada: \"" + extensao + "\"");
                }

            }
            catch (Exception erro)
            {
                // Rethrows to GenerateReport. There an IndexOutOfRangeException becomes a
                // PARAMETROS_ code and anything else an ERRO_ code with its message.
                throw erro;
            }

        }

    }
}
