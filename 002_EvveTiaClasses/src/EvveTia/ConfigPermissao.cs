/*
 * Gates screen functions with a permission value read from the database. ConfigPermissao looks it
 * up by screen and function and checks the logged-in user's type, while ConfigPermADM looks it up
 * by function alone and checks departments. Each Validar treats an empty value or "T" as open
 * access; otherwise it splits a comma list and shows the FrmLogin dialog to compare what the login
 * reports. BuscarNivel returns the raw value, using "T" when none is stored. TextoSql doubles the
 * quotes in each value placed in the query text.
 */
using System;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System.Windows.Forms;

namespace EvveTia
{
    public static class ConfigPermissao
    {
        /// <summary>
        /// Returns true with no dialog when no value or "T" is found. Login is filled only after a
        /// dialog login passes the level check; in every other case it stays empty.
        /// </summary>
        public static bool Validar(String Tela, String Funcao, out string Login)
        {
            Login = "";
            // Convert.ToString turns a null or DBNull scalar into an empty string, so a missing
            // row falls to the final else branch and access is granted.
            String Nivel = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("SELECT Nivel FROM DETNEW..ConfigPermissao WHere Tela ='" + TextoSql.Escapar(Tela) + "' AND Funcao='" + TextoSql.Escapar(Funcao) + "'")));
            if (!string.IsNullOrEmpty(Nivel))
            {
                if (Nivel == "T")
                    return true;
                else
                {
                    // For example, "A,B" gives {"A","B"}. Parts are not trimmed, so "A, B" gives "
                    // B" with a leading space.
                    string[] niveis = Nivel.Split(new[] { ',' });
                    var frm = new FrmLogin();
                    frm.Tela = Tela;
                    frm.Funcao = Funcao;
                    // ShowDialog blocks until the login window closes, so Valido, Tipo and Login
                    // are read only after the user finishes.
                    frm.ShowDialog();
                    if (frm.Valido)
                    {
                        if (!frm.Tipo.IN(niveis))
                        {
                            Geral.Message.Show("Usuario sem permissão");
                            return false;
                        }
                        else
                        {
                            Login = frm.Login;
                            return true;
                        }

                    }
                    else
                        return false;
                }
            }
            else
            {
                return true;
            }
        }

        public static string BuscarNivel(string Tela, string Funcao)
        {
            String Nivel = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("SELECT Nivel FROM DETNEW..ConfigPermissao WHere Tela ='" + TextoSql.Escapar(Tela) + "' AND Funcao='" + TextoSql.Escapar(Funcao) + "'")));
            if (string.IsNullOrEmpty(Nivel))
            {
                Nivel = "T";
            }
            return Nivel;
        }
    }

    public static class ConfigPermADM
    {
        /// <summary>
        /// DepAtual is checked against the department list first. The login dialog appears only
        /// when that check fails.
        /// </summary>
        public static bool Validar(String Funcao, String DepAtual,out String Login)
        {
            Login = "";
            String Nivel = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("SELECT Departamento FROM DETNEW..ConfigPermADM WHere Funcao='" + TextoSql.Escapar(Funcao) + "'")));
            if (!string.IsNullOrEmpty(Nivel))
            {
                if (Nivel == "T")
                    return true;
                else
                {
                    string[] departamentos = Nivel.Split(new[] { ',' });
                    if (DepAtual.IN(departamentos))
                        return true;
                    // Only Funcao is passed to the dialog; no Tela is set on this path.
                    var frm = new FrmLogin();
                    frm.Funcao = Funcao;
                    frm.ShowDialog();
                    if (frm.Valido)
                    {
                        // The department reported by the dialog is checked here, not its Tipo as
                        // in the screen check.
                        if (!frm.Departamento.IN(departamentos))
                        {
                            Geral.Message.Show("Usuario sem permissão");
                            return false;
                        }
                        else
                        {
                            Login = frm.Login;
                            return true;
                        }

                    }
                    else
                        return false;
                }
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Returns "T" when no departments are stored, which matches the open-access case in
        /// Validar.
        /// </summary>
        public static string BuscarNivel( string Funcao)
        {
            String Nivel = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("SELECT Departamento FROM DETNEW..ConfigPermADM WHere Funcao='" + TextoSql.Escapar(Funcao) + "'")));
            if (string.IsNullOrEmpty(Nivel))
            {
                Nivel = "T";
            }
            return Nivel;
        }
    }

    internal static class TextoSql
    {
        /// <summary>
        /// A null value becomes an empty string. For example, d'agua becomes d''agua, so the quote
        /// stays inside the SQL literal.
        /// </summary>
        public static string Escapar(string valor)
        {
            return valor == null ? "" : valor.Replace("'", "''");
        }
    }
}
