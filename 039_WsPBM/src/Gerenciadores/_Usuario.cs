/*
 * Reads and writes the Usuario and Vendedor tables through _Persistencia, using unqualified table
 * names. Save methods delete the row with the same key and insert it again, so they work as
 * upserts. Passwords are stored and compared exactly as passed, with no hashing here. Vendor
 * changes also call Remove(1) on the shared PBM._Geral.Convenios collection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;

namespace WsPBM.Gerenciadores
{
   public class _Usuario
    {
        private _Persistencia _persistencia;


        public _Usuario()
        {
            _persistencia = new _Persistencia();

        }



        public bool ValidaUsr(string Login, string Senha, out string Tipo)
        {

            // Matches the login and password text literally and returns the Tipo of the matching
            // row; true means a non-empty Tipo was found.
            string Tip = Convert.ToString(_persistencia.ExeculteScalar("Select Tipo from Usuario where login ='" + Login?.Replace("'", "''") + "' AND Senha ='" + Senha?.Replace("'", "''") + "'"));
            Tipo = Tip;

            return !string.IsNullOrEmpty(Tip);

        }

        public List<string> RetornaUsrs()
        {

            List<string> Usrs = new List<string>();

            // Reads every login into a list and closes the reader after the loop.
            OleDbDataReader dr1 = _persistencia.ExeculteReader("Select Login From Usuario order by login");

            while (dr1.Read())
            {

      
                Usrs.Add(Convert.ToString(dr1.GetValue(0)));

            }
            dr1.Close();

            return Usrs;


        }

        public DataTable ListarUsuarios()
        {

            DataTable dt = new DataTable();

            // DataTable.Load reads the reader to its end.
            dt.Load(_persistencia.ExeculteReader("Select login from Usuario order by login"));

            return dt;

        }

        public DataTable ListarVendedores()
        {

            DataTable dt = new DataTable();

            dt.Load(_persistencia.ExeculteReader("Select cpf,NomeVendedor from Vendedor order by NomeVendedor"));

            return dt;

        }

        public void GravaUsr(string Login, string Senha)
        {

            // Any existing row for the login is removed first, so its other columns are replaced,
            // not merged.
            _persistencia.ExeculteNoQuery("DELETE FROM Usuario WHere Login ='" + Login?.Replace("'", "''") + "'");
            // Inserts with CodPessoa 1, CodEmpresa 4 and Tipo 'G' for every saved user.
            _persistencia.ExeculteNoQuery("Insert into Usuario(CodPessoa,CodEmpresa,Login,Senha,Tipo) Values(1,4,'" + Login?.Replace("'", "''") + "'," +
                        "'"+Senha?.Replace("'", "''")+"','G')");

        }

        public void DeletaUsr(string Login)
        {

            _persistencia.ExeculteNoQuery("DELETE FROM Usuario WHere Login ='" + Login?.Replace("'", "''") + "'");

        }

        public void BuscaUsr(string Login,out string Senha)
        {

            Senha = "";
            OleDbDataReader dr = _persistencia.ExeculteReader("Select Login,Senha FROM Usuario WHere Login ='" + Login?.Replace("'", "''") + "'");
            // Only the first matching row is read; with no match, Senha stays "".
            if (dr.HasRows)
            {
                dr.Read();
                Senha = Convert.ToString(dr.GetValue(1));
                
            }
            dr.Close();

        }


        public void GravaVendedor(string Cpf, string Nome,string Senha)
        {

            _persistencia.ExeculteNoQuery("DELETE FROM Vendedor WHere Cpf ='" + Cpf?.Replace("'", "''") + "'");
            _persistencia.ExeculteNoQuery("Insert into Vendedor(Cpf,NomeVendedor,Senha) Values('" + Cpf?.Replace("'", "''") + "'," +
                        "'"+Nome?.Replace("'", "''")+"','"+Senha?.Replace("'", "''")+"')");

            // Also called by DeletaVendedor, so every vendor change removes 1 from the shared
            // collection.
            PBM._Geral.Convenios.Remove(1);

        }

        public void DeletaVendedor(string Cpf)
        {

            _persistencia.ExeculteNoQuery("DELETE FROM Vendedor WHere Cpf ='" + Cpf?.Replace("'", "''") + "'");

            PBM._Geral.Convenios.Remove(1);

        }

        public void BuscaVendedor(string Cpf, out string Nome,out string Senha)
        {

            Nome = "";
            Senha = "";
            OleDbDataReader dr = _persistencia.ExeculteReader("Select Cpf,NomeVendedor,Senha FROM Vendedor WHere Cpf ='" + Cpf?.Replace("'", "''") + "'");
            // With no matching row, Nome and Senha stay "".
            if (dr.HasRows)
            {
                dr.Read();
                Nome = Convert.ToString(dr.GetValue(1));
                Senha = Convert.ToString(dr.GetValue(2));
            }
            dr.Close();

        }



    }
}
