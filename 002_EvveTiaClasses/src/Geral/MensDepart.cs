/*
 * Reads department messages of a company that are newer than a given Id, and records new ones.
 * Busca asks AtualizarMensagens for the rows, which filters in SQL, and then filters them again in
 * memory. Gravar does not insert into MensDepart itself: it encrypts the insert statement and
 * stores it as a row of Historico..COMANDOS.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    public class MensDepart
    {

        public int Id { get; set; }
        public int CodEmpresa { get; set; }
        public string Departamento { get; set; }
        public string Mensagem { get; set; }
        public string Tela { get; set; }

        /// <summary>
        /// Filters again in memory after the query. When Depart is null or empty, the query does
        /// not filter by department, and this comparison then keeps rows of every
        /// department.
        /// </summary>
        public static List<MensDepart> Busca(int CodEmp, string Depart, int UltId)
        {
            List<MensDepart> list = AtualizarMensagens(CodEmp, Depart, UltId);
            return list.FindAll(i => i.CodEmpresa == CodEmp & (string.IsNullOrEmpty(Depart) || i.Departamento == Depart) & i.Id > UltId);
        }

        private static List<MensDepart> AtualizarMensagens(int CodEmpresa, string Departamento, int UltId)
        {
            List<MensDepart> list = new List<MensDepart>();

            // UltId and CodEmpresa go into the text as numbers; the department is quoted with any
            // single quote doubled, and is left out when empty.
            StringBuilder sqlString = new StringBuilder("SELECT Id,CodEmpresa,Departamento,Mensagem,Tela FROM DETNEW..MensDepart WHERE Id >" + UltId.ToString() + " and CodEmpresa =" + CodEmpresa.ToString() + " " + (string.IsNullOrEmpty(Departamento) ? "" : " AND Departamento ='" + Departamento.Replace("'", "''") + "' "));

            // The using statement covers the whole while loop, so the reader is disposed after the
            // last row.
            using (System.Data.IDataReader ds = AcessoDados.DAL.GetDataReader(AcessoDados.CommandSql.Select(sqlString.ToString())))

            while (ds.Read())
            {
                // Columns are read by position, in the order of the SELECT; Convert.ToString turns
                // a DBNull into an empty string.
                var row = new MensDepart()
                {
                    Id = Convert.ToInt32(ds.GetValue(0)),
                    CodEmpresa = Convert.ToInt32(ds.GetValue(1)),
                    Departamento = Convert.ToString(ds.GetValue(2)),
                    Mensagem = Convert.ToString(ds.GetValue(3)),
                    Tela = Convert.ToString(ds.GetValue(4))
                };

                list.Add(row);
            };
            return list;
        }

        public static void Gravar(int CodEmpresa, string Mensagem, string Tela)
        {
            // The new Id is the company's highest Id plus 1, or 1 for its first message, and it is
            // computed inside the INSERT itself.
            string sql = "insert into DETNEW..MensDepart(Id,CodEmpresa,Departamento,Mensagem,Tela,Data) " +
                         "values((select COALESCE(max(id),0) + 1 from detnew..mensDepart where codempresa = " + CodEmpresa + ")," + CodEmpresa + "," + CodEmpresa + ",'" + (Mensagem ?? string.Empty).Replace("'", "''") + "','" + (Tela ?? string.Empty).Replace("'", "''") + "',GETDATE())";

            sql = Config.Criptografia.EncryptPassword(sql);

            string guid = System.Guid.NewGuid().ToString();

            // The stored row gets its own INDX, the highest for that loja plus 1, and a fresh
            // GUID.
            AcessoDados.DAL.ExecuteNonQuerySRServ(AcessoDados.CommandSql.Select("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) values(" + CodEmpresa + ",(SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA= " + CodEmpresa + "),'" + sql + "','" + guid + "')"));
        }
    }
}
