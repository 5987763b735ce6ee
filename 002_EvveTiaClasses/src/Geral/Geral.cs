using System;
using System.Globalization;
using System.IO;
using System.Linq;
using DalviZa;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Program-wide values and small helpers. Reached also as EvveTia.Geral and
    /// EvveTia.Classes.Config.Geral (both derive from this class and add nothing).
    /// </summary>
    public class Geral
    {
        /// <summary>Number of the store this program runs at (shared with DalviZa).</summary>
        public static int NumeroLoja
        {
            get => GerenciadorStatico.NumeroLoja;
            set => GerenciadorStatico.NumeroLoja = value;
        }

        public static bool UsaReplicSiteConv { get; set; }
        public static bool ExecultandoNaCentral { get; set; }
        public static bool ContEstoqLote { get; set; }
        public static bool ReplicCli { get; set; }
        public static bool Televendas { get; set; }
        public static string UfPadrao { get; set; } = "SP";

        /// <summary>Message boxes of the program, also reached as Geral.Geral.Message.</summary>
        public class Message : Classes.Geral.Message { }

        /// <summary>The passphrase key the SQL names, as an SQL literal (nothing is decoded).</summary>
        public static string GetSenha(string chave) => "'" + (chave ?? "").Replace("'", "''") + "'";

        /// <summary>A price as an SQL number: dot as the decimal separator.</summary>
        public static string FormatarPrecoSQL(decimal valor) => valor.ToString("0.00##", CultureInfo.InvariantCulture);
        public static string FormatarPrecoSQL(double valor) => FormatarPrecoSQL((decimal)valor);
        public static string FormatarPrecoSQL(string valor) => LimpaPrecoSql(valor);

        /// <summary>A price typed with any separators as an SQL number ("1.234,56" gives "1234.56").</summary>
        public static string LimpaPrecoSql(string preco)
        {
            if (string.IsNullOrWhiteSpace(preco)) return "0";
            preco = preco.Trim().Replace("R$", "").Replace(" ", "");
            int virgula = preco.LastIndexOf(','), ponto = preco.LastIndexOf('.');
            int sep = Math.Max(virgula, ponto);
            if (sep < 0) return preco;
            // A lone dot followed by three digits is a thousands separator.
            if (virgula < 0 && preco.Count(c => c == '.') == 1 && preco.Length - ponto - 1 == 3) return preco.Replace(".", "");
            string inteira = new string(preco.Substring(0, sep).Where(c => char.IsDigit(c) || c == '-').ToArray());
            return (inteira.Length == 0 ? "0" : inteira) + "." + preco.Substring(sep + 1);
        }
        public static string LimpaPrecoSql(decimal preco) => FormatarPrecoSQL(preco);
        public static string LimpaPrecoSql(double preco) => FormatarPrecoSQL(preco);

        public static string FiltrarNumeros(string texto) => new string((texto ?? "").Where(char.IsDigit).ToArray());

        public static bool IsNumeric(string texto) => decimal.TryParse(texto, NumberStyles.Any, CultureInfo.CurrentCulture, out _);

        /// <summary>Modulo 11 check digit (weights 2..9); results 0, 10 and 11 give 1.</summary>
        public static int DigitoModulo11(string numero)
        {
            int soma = 0, peso = 2;
            for (int i = numero.Length - 1; i >= 0; i--)
            {
                soma += (numero[i] - '0') * peso;
                peso = peso == 9 ? 2 : peso + 1;
            }
            int digito = 11 - soma % 11;
            return digito == 0 || digito == 10 || digito == 11 ? 1 : digito;
        }

        public static void LimparDiretorio(string diretorio, string padrao)
        {
            if (!Directory.Exists(diretorio)) return;
            foreach (var arquivo in Directory.GetFiles(diretorio, padrao)) File.Delete(arquivo);
        }

        /// <summary>Prints a management (non-fiscal) report text on the default printer.</summary>
        public static void ImprimirGerenciais(string texto)
        {
            using (var doc = new System.Drawing.Printing.PrintDocument())
            {
                doc.PrintPage += (s, e) => e.Graphics.DrawString(texto, new System.Drawing.Font("Courier New", 8), System.Drawing.Brushes.Black, e.MarginBounds.Location);
                doc.Print();
            }
        }
    }
}

namespace EvveTia.Classes.Geral
{
    /// <summary>Message boxes of the program (FrmMessagem through Msg).</summary>
    public class Message
    {
        private static readonly Msg msg = new Msg();
        public static byte Show(string texto) => msg.Show(texto);
        public static byte Show(string texto, TipoMensagem tipo) => msg.Show(texto, tipo);
        public static byte Show(string texto, TipoMensagem tipo, Mensagem mensagem) => msg.Show(texto, tipo, mensagem);
        public static void Close() => msg.Close();
    }
}

namespace EvveTia
{
    /// <summary>The program-wide Geral under its short name.</summary>
    public class Geral : Classes.Geral.Geral { }
}

namespace EvveTia.Classes.Config
{
    /// <summary>The program-wide Geral under the Config name.</summary>
    public class Geral : Classes.Geral.Geral { }
}
