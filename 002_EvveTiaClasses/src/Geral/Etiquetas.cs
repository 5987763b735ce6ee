/*
 * Turns the rows of a DataTable into label-printer command text and sends it to the LPT1 port,
 * three labels per batch. GerarArquivo reads the configured print mode and calls
 * GerarArquivoZebra2844 only when that mode is 1. The generator asks the user to confirm, then
 * builds a header and appends text commands for each row into one of three horizontal slots. After
 * every third row, and once more for any leftover rows, it writes the batch to a numbered TXT file
 * in the ETQ folder under the current directory and copies that file to LPT1. Finally the folder's
 * *.txt files are passed to Geral.LimparDiretorio.
 */
using EvveTia.Classes.Config;
using DalviZa;
using DalviZa.Db;
using DalviZa.WinControls;
using Util = DalviZa.Util;
using System;
using System.Data;
using System.IO;
using System.Text;
using System.Threading;

namespace EvveTia.Classes.Geral
{
    public class Etiquetas
    {
        public class Etiq
        {
            public Int64 CodProduto { get; set; }
            public string DescricaoProduto { get; set; }
            public int Quantidade { get; set; }
            public DateTime Data { get; set; }
            public DateTime DataUltMov { get; set; }
            public string DescricaoGrupo { get; set; }
        }

        public static void GerarArquivo(DataTable Dt)
        {
            // Prefixing "0" lets an empty setting parse as zero: "" becomes "0" and gives 0, while
            // "1" becomes "01" and gives 1. Any value other than 1 prints nothing.
            Int32 ModoImp = Convert.ToInt32("0" + Util.ConfiguracaoGeral.W_MODOIMPETIQUETA);
            if (ModoImp == 1)
                GerarArquivoZebra2844(Dt);
        }

        /// <summary>
        /// Expects column 0 to hold the code, column 1 the description, column 2 the value read
        /// into PrecoOferta and column 3 the price that is printed.
        /// </summary>
        private static void GerarArquivoZebra2844(DataTable Dt)
        {
            int cont = 0;
            int Arq = 0;
            Single Preco = 0;
            Single PrecoOferta = 0;
            Int64 Codigo = 0;
            string Descricao = "";
            // Printed after the padded product code on the first line of every label.
            string Nome = Convert.ToString(Util.ConfiguracaoGeral.W_NOMEIMPETIQ);
            // The folder must exist before the StreamWriter calls below create files in it.
            if (!Directory.Exists(Directory.GetCurrentDirectory() + @"\ETQ"))
            {
                Directory.CreateDirectory(Directory.GetCurrentDirectory() + @"\ETQ");
            }
            // On Cancel the method returns before any text is built or any file is written.
            if (Geral.Message.Show("Posicione a impressora e clique em Ok para começar a impressão", TipoMensagem.Question, Mensagem.OKCancela) == Convert.ToByte(ButoesMensagem.Cancela)) { return; }


            StringBuilder Texto = new StringBuilder();
            try
            {
                #region Cabeçalho 2844
                Texto.AppendLine(@"Q320,019");
                Texto.AppendLine(@"q831");
                Texto.AppendLine(@"rN");
                Texto.AppendLine(@"S5");
                Texto.AppendLine(@"D12");
                Texto.AppendLine(@"ZT");
                Texto.AppendLine(@"JB");
                Texto.AppendLine(@"OD");
                Texto.AppendLine(@"R56,0");
                Texto.AppendLine(@"N");
                #endregion

                foreach (DataRow Dr in Dt.Rows)
                {
                    Codigo = Convert.ToInt64(Dr[0]);
                    Descricao = Convert.ToString((Dr[1]));
                    Preco = Convert.ToSingle(Dr[3]);
                    PrecoOferta = Convert.ToSingle(Dr[2]);

                    //Posições 2844 x=33; y=13,30 ; 0=56 , 0=43 , 2,2=85
                    //inicio do x padrão 2844 em 33,273,513   
                    string[] arrdesc = EvveTia.Classes.Config.Function.QuebrarFrase(Descricao, 20, null);
                    // Each row's slot is chosen by cont, with x = 33 + cont * 240. That gives x =
                    // 33, 273 and 513 for cont 0, 1 and 2. The code is padded to 8 characters so
                    // that Nome starts at the same place on every label.
                    Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",13,0,1,1,1,N,\"" + Codigo.ToString().PadRight(8, ' ') + " " + Nome.ToString() + "\"");
                    // Description lines that QuebrarFrase does not return are filled with 20
                    // spaces. This way every label always gets text at y = 30, 56 and 43.
                    if (arrdesc.Length > 0)
                    {
                        Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",30,0,1,1,1,N,\"" + arrdesc[0].ToString() + "\"");
                        if (arrdesc.Length > 1)
                        {
                            Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",56,0,1,1,1,N,\"" + arrdesc[1].ToString() + "\"");
                            if (arrdesc.Length > 2)
                            {
                                Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",43,0,1,1,1,N,\"" + arrdesc[2] + "\"");
                            }
                            else
                                Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",43,0,1,1,1,N,\"" + "".PadLeft(20, ' ') + "\"");
                        }
                        else
                        {
                            Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",56,0,1,1,1,N,\"" + "".PadLeft(20, ' ') + "\"");
                            Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",43,0,1,1,1,N,\"" + "".PadLeft(20, ' ') + "\"");
                        }

                    }
                    else
                    {
                        Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",30,0,0,1,1,N,\"" + "".PadLeft(20, ' ') + "\"");
                        Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",56,0,0,1,1,N,\"" + "".PadLeft(20, ' ') + "\"");
                        Texto.AppendLine(@"A" + ((33) + (cont * 240)).ToString() + ",43,0,0,1,1,N,\"" + "".PadLeft(20, ' ') + "\"");
                    }

                    // The price is shown with two decimals. For example, 12.5 becomes "R$ 12.50",
                    // with the decimal separator taken from the current culture.
                    Texto.AppendLine(@"A" + ((50) + (cont * 240)).ToString() + ",85,0,1,2,2,N,\"R$ " + Preco.ToString("0.00") + "\"");

                    cont = cont + 1;
                    // The third label closes a batch with P1 and gets the next file number. For
                    // example, 7 rows produce ETIQUETA1 and ETIQUETA2 with three labels each, and
                    // ETIQUETA3 with one label.
                    if (cont == 3)
                    {
                        Texto.AppendLine(@"P1");
                        Arq = Arq + 1;
                        StreamWriter Tx1 = new System.IO.StreamWriter(System.IO.Directory.GetCurrentDirectory() + @"\ETQ\ETIQUETA" + Arq.ToString() + ".TXT");
                        Tx1.Write(Texto.ToString());
                        Tx1.Close();

                        // Copying to the LPT1 device name sends the file's bytes to the printer.
                        // The true argument allows overwriting.
                        File.Copy(System.IO.Directory.GetCurrentDirectory() + @"\ETQ\ETIQUETA" + Arq.ToString() + ".TXT", "LPT1", true);

                        // Waits half a second between batches before the next one is sent.
                        Thread.Sleep(500);

                        cont = 0;
                        // A fresh builder with the header repeated makes each file a complete job
                        // on its own.
                        Texto = new StringBuilder();
                        #region Cabeçalho 2844
                        Texto.AppendLine(@"Q320,019");
                        Texto.AppendLine(@"q831");
                        Texto.AppendLine(@"rN");
                        Texto.AppendLine(@"S5");
                        Texto.AppendLine(@"D12");
                        Texto.AppendLine(@"ZT");
                        Texto.AppendLine(@"JB");
                        Texto.AppendLine(@"OD");
                        Texto.AppendLine(@"R56,0");
                        Texto.AppendLine(@"N");
                        #endregion
                    }
                }
                // Sends the final partial batch. When the row count is a multiple of three, or the
                // table is empty, no extra file is made.
                if (cont > 0)
                {
                    Texto.AppendLine(@"P1");
                    Arq = Arq + 1;
                    StreamWriter Tx1 = new System.IO.StreamWriter(System.IO.Directory.GetCurrentDirectory() + @"\ETQ\ETIQUETA" + Arq.ToString() + ".TXT");
                    Tx1.Write(Texto.ToString());
                    Tx1.Close();

                    File.Copy(System.IO.Directory.GetCurrentDirectory() + @"\ETQ\ETIQUETA" + Arq.ToString() + ".TXT", "LPT1", true);

                    Thread.Sleep(500);

                    Texto = new StringBuilder();
                }
            }
            catch
            {

                // Any exception stops the remaining rows, but batches already copied to LPT1 stay
                // printed.
                Geral.Message.Show("Erro na geração dos arquivos de etiqueta");
            }
            // Runs after both a normal finish and a caught error. It does not run when the user
            // cancels at the prompt.
            Geral.LimparDiretorio(Directory.GetCurrentDirectory() + @"\ETQ", "*.txt");
        }

    }
}
