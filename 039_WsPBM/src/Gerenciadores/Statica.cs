/*
 * Shared helpers live here: SHA-1 password hashing, price and text cleanup for SQL strings, a
 * transaction counter, and the current manager login. SetarGerente records that login in
 * HistoricoTurno and BuscarGerente reads it back. Static members are shared by every instance and
 * request in the process, while NumTransacao counts per instance.
 */
using PBM;
using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;

namespace WsPBM.Gerenciadores
{
    public class Statica
    {
        public readonly _Persistencia _persistencia = new _Persistencia();
        private int FieldTrans = 0;
        public static long NumProxVenda = 0;
        public static int CodEmpresa { set; get; }
        public static DateTime DtAtualizacaoProd;
        /// <summary>
        /// One cached login for the whole process, not kept per company. SetarGerente fills it, or
        /// BuscarGerente fills it on first need.
        /// </summary>
        private static string GerenteAtu { set; get; }

        public Statica()
        {
        }

        /// <summary>
        /// Returns the hash as uppercase hex byte pairs joined by hyphens, which is 59 characters
        /// for SHA-1's 20 bytes. A null Senha throws from GetBytes.
        /// </summary>
        public static string CriptografarSHA1(string Senha)
        {
            SHA1 Sha = new SHA1Managed();
            byte[] bSenha = Encoding.UTF8.GetBytes(Senha);
            byte[] hash = Sha.ComputeHash(bSenha);
            return BitConverter.ToString(hash);            
        }
        
        public void SetarGerente(int CodEmpresa, string Login)
        {
            // DATEFORMAT DMY makes SQL Server read the dd/MM/yyyy timestamp day first. Quotes in
            // Login are doubled, and a null Login is stored as an empty string.
            _persistencia.ExeculteNoQuery( "SET DATEFORMAT DMY;INSERT INTO HISTORICO..HistoricoTurno(CodEmpresa,Login,DataHora) VALUES(" + CodEmpresa.ToString() + ",'" + (Login ?? string.Empty).Replace("'", "''") + "','" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + "')");
            GerenteAtu = Login;
        }

        public string BuscarGerente(int CodEmpresa)
        {
            // Queries only while the cache is empty. Convert.ToString turns a missing row or NULL
            // into an empty string, so the next call queries again.
            if ((String.IsNullOrEmpty(GerenteAtu)))
            {
                GerenteAtu = Convert.ToString(_persistencia.ExeculteScalar("SELECT top 1 Login FROM HISTORICO..HistoricoTurno where codempresa =" + CodEmpresa.ToString() + " order by Id desc") );
            }
            return GerenteAtu;
        }
        public int NumTransacao
        {
            get
            {
                // Each read advances the counter: a fresh instance yields 1, 2, 3 and so on, and
                // setting 10 makes the next read return 11.
                FieldTrans = FieldTrans + 1;
                return FieldTrans;
            }
            set
            {
                FieldTrans = value;
            }
        }
        
        /// <summary>
        /// Normalizes a price to a dot decimal separator by comparing the positions of the last
        /// comma and the last dot. "1.234,56" becomes "1234.56", "1,234.56" becomes "1234.56",
        /// "12,5" becomes "12.5", and text with only dots is unchanged. A null Preco throws inside
        /// the try, and null is returned.
        /// </summary>
        public static string LimpaPrecoSql(string Preco)
        {
            bool Separou;
            bool SomentePonto;
            int posiSepara;
            int posiPonto;
            int Pos;

            try
            {
                Separou = false;
                SomentePonto = false;
                posiSepara = 0;
                posiPonto = 0;
                Pos = 0;

                while (Pos < Preco.Length)
                {
                    if (Preco.Substring(Pos, 1) == ",")
                    {
                        Separou = true;
                        posiSepara = Pos;
                    }
                    else if (Preco.Substring(Pos, 1) == ".")
                    {
                        SomentePonto = true;
                        posiPonto = Pos;
                    }
                    Pos = Pos + 1;
                }

                if (Separou & SomentePonto)
                {
                    if (posiSepara > posiPonto)
                    {
                        Preco = Preco.Replace(".", "");
                        Preco = Preco.Replace(",", ".");
                    }
                    else
                    {
                        Preco = Preco.Replace(",", "");
                    }
                }
                else if (Separou && !SomentePonto)
                {
                    Preco = Preco.Replace(Convert.ToChar(","), Convert.ToChar("."));
                }

                return Preco;
            }
            catch
            { }
            return Preco;
        }

        public static string LimpaTexto(string Texto)
        {
            return Texto.Replace("'", "").Replace("*", "");
        }
    }
}
