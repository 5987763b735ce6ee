/*
 * Checks logins and manages rows of the DETNEW..UsuarioConv table by building SQL text and running
 * it through DAL, passing every user value through Escapar first. Validar first tries a stored
 * login/password pair. Failing that, a login longer than ten characters is looked up as a CPF, and
 * a numeric one as a CodPessoa in Conveniados. A match whose password hash is accepted is written
 * into UsuarioConv through CadastraUsr. The out message carries either an error text or the user
 * type.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;

namespace EvveTia
{
    public class _Usuario
    {
        public string LoginAtual { get; set; }

        /// <summary>
        /// Doubles single quotes so the value stays inside a quoted SQL literal, e.g. O'Brien
        /// becomes O''Brien; null becomes an empty text.
        /// </summary>
        private static string Escapar(string Valor)
        {
            return (Valor ?? "").Replace("'", "''");
        }

        public bool Validar(string Usuario, string Senha, out string Mensagem)
        {

            SHA1 sha1 = new SHA1Managed();

            byte[] Hash;

            // A stored row whose type is null or empty also yields an empty text here, so it is
            // handled like no match.
            var TipoUsr = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("Select COALESCE(tipo_usr,'') from DETNEW..UsuarioConv where Login_usr ='" + Escapar(Usuario) + "' AND Senha_usr='" + Escapar(Senha) + "'")));
            
            if (TipoUsr.Length == 0)
            {
                int Resultado = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("Select count(*) from DETNEW..UsuarioConv where Login_usr ='" + Escapar(Usuario) + "'")));
                // The login exists but the password did not match.
                if(Resultado > 0)
                {
                    Mensagem = "Senha Incorreta";
                    return false;
                }
                else if(Usuario.Length > 10)
                {

                    var CPFRes = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("Select COALESCE(CPF,'0') from Pessoa INNER JOIN Convenio ON Convenio.CodPessoa = Pessoa.CodPessoa where CPF='" + Escapar(Usuario) + "'")));
                    // COALESCE turns a null CPF into '0', so only a result longer than one
                    // character counts as a found CPF.
                    if(CPFRes.Length > 1)
                    {
                        // Senha must equal the SHA-1 of the login's digits in BitConverter form:
                        // uppercase hex pairs joined by hyphens, such as 'A1-0F-...'.
                        byte[] buffer = Encoding.UTF8.GetBytes(Geral.FiltrarNumeros(Usuario));
                        Hash = sha1.ComputeHash(buffer);
                        if (BitConverter.ToString(Hash) != Senha)
                        {
                            Mensagem = "Login/senha Inválido";
                            return false;
                        }
                        else
                        {
                            CadastraUsr(Usuario, Senha, "E");
                            Mensagem = "E";
                            return true;
                        }
                        
                    }
                    else
                    {
                        Mensagem = "Login Inválido";
                        return false;
                    }
                    
                }
                else
                {
                    int result;
                    // A login of ten characters or fewer that does not parse as an int, such as
                    // 'abc', is rejected without querying Conveniados.
                    if (!int.TryParse(Usuario, out result))
                    {
                        Mensagem = "Login/senha Inválido";
                        return false;
                    }
                    else
                    {
                        int ResultadoC = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("Select Count(*) from Conveniados where CodPessoa='" + Escapar(Usuario) + "'")));

                        if (ResultadoC > 0)
                        {
                            // Here Senha is compared with the hash of the fixed text shown, not of
                            // the login, in the same hyphenated hex form.
                            byte[] buffer = Encoding.UTF8.GetBytes(Geral.FiltrarNumeros("123456"));
                            Hash = sha1.ComputeHash(buffer);
                            if (BitConverter.ToString(Hash) != Senha)
                            {
                                Mensagem = "Login/senha Inválido";
                                return false;
                            }
                            else
                            {
                                CadastraUsr(Usuario, Senha, "C");
                                Mensagem = "C";
                                return true;
                            }
                        }
                        else
                        {
                            Mensagem = "Login Inválido";
                            return false;
                        }
                    }


                    
                }
                
                
            }
            else
            {
                Mensagem = TipoUsr;
                return true;
            }

        }

        public void CadastraUsr(string Usuario, string Senha, string Tipo)
        {
            // An existing login has only its password overwritten and keeps its stored type, so
            // Tipo is used only for a new row; a login whose type is null or empty reads as absent
            // here and gets a new row inserted.
            var login = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("Select COALESCE(tipo_usr,'') from DETNEW..UsuarioConv where Login_usr ='" + Escapar(Usuario) + "'")));
            if (!String.IsNullOrEmpty(login))
            {
                AlterarSenhaForc(Usuario, Senha);
            }
            else
            {
                // VALUES has no column list, so this relies on the table's columns being login,
                // password and type, in that order.
                DAL.ExecuteNonQuery(CommandSql.Select("INSERT INTO DETNEW..UsuarioConv VALUES('" + Escapar(Usuario) + "','" + Escapar(Senha) + "','" + Escapar(Tipo) + "')"));
            }
            
        }
   
        public void AlterarSenha(string Usuario, string Senha, string Nova)
        {
            var Outr = "";
            // When validation fails, the update is skipped silently and the message from Validar
            // is discarded.
            if (Validar(Usuario, Senha, out Outr))
            {
                DAL.ExecuteNonQuery(CommandSql.Select("UPDATE DETNEW..UsuarioConv SET Senha_usr ='" + Escapar(Nova) + "' where Login_Usr ='" + Escapar(Usuario) + "'"));
            }
            
        }

        public void AlterarSenhaForc(string Usuario, string Nova)
        {
            DAL.ExecuteNonQuery(CommandSql.Select("UPDATE DETNEW..UsuarioConv SET Senha_usr ='" + Escapar(Nova) + "' where Login_Usr ='" + Escapar(Usuario) + "'"));
            
        }

        public void Deletar(string Usuario)
        {
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM DETNEW..UsuarioConv where Login_Usr ='" + Escapar(Usuario) + "'"));
        }
        public DataTable Listar()
        {
            return DAL.GetDataTable(CommandSql.Select("SELECT Login_usr as Login From DETNEW..UsuarioConv ORDER by Login_usr"));
        }

        public DataTable ListarUsuarios()
        {
            return DAL.GetDataTable(CommandSql.Select("Select login from Usuario order by login"));
        }
    }
}
