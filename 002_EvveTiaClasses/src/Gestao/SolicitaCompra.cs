/*
 * Manages purchase requests for each company and product in the SolicitaCompra table, with a
 * status of 0, 1 or 2 shown as text by StatusFull. Inserir is the main entry point: it adds a new
 * row, adds the quantity to a row with the same product and status, or copies a new status onto an
 * existing row. Ids are numbered per company as the highest Id plus one. Reads join Produto for
 * the description and take the client name from Pessoa, and updates and deletes are SQL strings
 * built from the object's values.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Text;

namespace EvveTia.Classes.Gestao
{
    /// <summary>
    /// CodEmpresa, Id and CodProduto form the key. Cliente and NomeFabricante come only from the
    /// selects that name them, and StatusFull is computed, so object writes skip all the
    /// NAO_MAPEADA columns.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class SolicitaCompra
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Id { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        public int Quantidade { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }
        public DateTime Data { get; set; }
        public int Status { get; set; }
        public String Obs { get; set; }
        public Int64 CodPessoa { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Cliente { get; set; }
        /// <summary>
        /// Read-only and recomputed from Status on each read.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string StatusFull { get => RetornaDescStatus(Status); }
        [Coluna(NAO_MAPEADA = true)]
        public string NomeFabricante { get; set; }

        /// <summary>
        /// Maps 0 to PENDENTE, 1 to PEDIDO FEITO, 2 to FINALIZADO, and any other value to an empty
        /// string.
        /// </summary>
        private string RetornaDescStatus(int status)
        {
            if (status == 0)
                return "PENDENTE";
            else if (status == 1)
                return "PEDIDO FEITO";
            else if (status == 2)
                return "FINALIZADO";
            else
                return "";
        }

        /// <summary>
        /// When AlteraStatus is false, this looks for a row with the same company, product and
        /// status. If none is found, it takes a new Id and inserts the object; otherwise it raises
        /// the stored quantity, so 5 stored plus 3 requested stores 8. When AlteraStatus is true,
        /// the status lookup is skipped.
        /// </summary>
        public static void Inserir(SolicitaCompra Sol, bool AlteraStatus = false)
        {
            DbHelper _dbHelper = new DbHelper();
            SolicitaCompra solicComprasaTemp = null;
            if (!AlteraStatus)
                solicComprasaTemp = Buscar(Sol.CodEmpresa, Sol.CodProduto, Sol.Status);

            if (solicComprasaTemp == null && !AlteraStatus)
            {
                Sol.Id = Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE( MAX(Id),0)+1 FROM DETNEW..SolicitaCompra Where CodEmpresa = " + Sol.CodEmpresa.ToString()), false));
                _dbHelper.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.INSERIR);
            }
            else if (AlteraStatus)
            {
                // Takes the Id of a row for the company and product in any status, then sets that
                // row's Status to Sol.Status with the current time. Any exception thrown here is
                // caught and discarded, and Inserir returns normally.
                try
                {
                    solicComprasaTemp = BuscarParaRenovarData(Sol.CodEmpresa, Sol.CodProduto);
                    Sol.Id = solicComprasaTemp.Id;
                    AlterarStatus(Sol);

                }
                catch { }
            }
            else
            {
                // Sol.Id is pointed at the found row, so that AlterarQuant updates that row and
                // not a new one.
                Sol.Id = solicComprasaTemp.Id;
                AlterarQuant(Sol, solicComprasaTemp.Quantidade + Sol.Quantidade);
            }
        }

        /// <summary>
        /// An Id of zero or below gets the company's highest Id plus one (no rows gives 1) and the
        /// object is inserted. Otherwise the stored row is deleted and the object is inserted in
        /// its place.
        /// </summary>
        public static void Gravar(ref SolicitaCompra Sol)
        {
            DbHelper _dbHelper = new DbHelper();
            if (Sol.Id <= 0)
            {
                Sol.Id = Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando($"SELECT COALESCE( MAX(Id),0)+1 FROM DETNEW..SolicitaCompra Where CodEmpresa = {Sol.CodEmpresa}"), false));
                _dbHelper.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.INSERIR);
            }
            else
            {
                _dbHelper.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.EXCLUIR);
                _dbHelper.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.INSERIR);
            }
        }

        /// <summary>
        /// Returns every request of the company in any status, with the product description and the
        /// first matching Pessoa name as Cliente; NomeFabricante stays unset here.
        /// </summary>
        public static List<SolicitaCompra> Buscar(int CodEmpresa)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                " SELECT " +
                "  CodEmpresa,Id,SolicitaCompra.CodProduto,DescricaoProduto,Quantidade,Data,SolicitaCompra.Status,SolicitaCompra.Obs,SolicitaCompra.CodPessoa,(SELECT TOP 1 Nome FROM DETNEW..Pessoa where CodPessoa = SolicitaCompra.CodPessoa) as Cliente" +
                " FROM" +
                "  SolicitaCompra" +
                "   INNER JOIN" +
                "    Produto" +
                "    ON" +
                "      Produto.CodProduto = SolicitaCompra.CodProduto " +
                " WHERE" +
                "  CodEmpresa =" + CodEmpresa.ToString()
                );
            return Gerenciador.ListT<SolicitaCompra>(sb);
        }
        /// <summary>
        /// Narrows the result to one status (0 by default) and to Data from the start of di to
        /// 23:59:59 of df, so di 1 March and df 3 March cover three full days. The inner join on
        /// PRODFABRICANTE fills NomeFabricante and drops requests whose product has no matching
        /// PRODFABRICANTE row.
        /// </summary>
        public static List<SolicitaCompra> Buscar(int CodEmpresa, DateTime di, DateTime df, int status = 0)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append($@"SELECT
                                  CodEmpresa
                                , Id
                                , SolicitaCompra.CodProduto
                                , DescricaoProduto
                                , Quantidade
                                , Data
                                , SolicitaCompra.Status
                                , SolicitaCompra.Obs
                                , SolicitaCompra.CodPessoa
                                , (
                                    SELECT
                                      TOP 1 Nome
                                    FROM
                                      DETNEW..Pessoa
                                    where
                                      CodPessoa = SolicitaCompra.CodPessoa
                                  )
                                  as Cliente
                                , PF.RazaoSocial AS NomeFabricante
                                FROM
                                  SolicitaCompra
                                  INNER JOIN
                                    Produto
                                    ON
                                      Produto.CodProduto = SolicitaCompra.CodProduto
                                  INNER JOIN
                                    PRODFABRICANTE PF
                                    ON
                                      PF.CODFABRICANTE = PRODUTO.CODFABRICANTE WHERE CodEmpresa = {CodEmpresa} and data between '{di:dd/MM/yyyy 00:00:00}' and '{df:dd/MM/yyyy 23:59:59}' AND SolicitaCompra.Status = {status}");
            return Gerenciador.ListT<SolicitaCompra>(sb);
        }

        /// <summary>
        /// Single-row lookup that Inserir uses to find a row to merge into; Obs, CodPessoa and
        /// Cliente are not selected.
        /// </summary>
        public static SolicitaCompra Buscar(int CodEmpresa, long CodProduto, int Status)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                " SELECT " +
                "  Id, CodEmpresa,SolicitaCompra.CodProduto,DescricaoProduto,Quantidade,Data,SolicitaCompra.Status" +
                " FROM" +
                "  SolicitaCompra" +
                "   INNER JOIN" +
                "    Produto" +
                "    ON" +
                "      Produto.CodProduto = SolicitaCompra.CodProduto " +
                " WHERE" +
                "  CodEmpresa =" + CodEmpresa.ToString() + " AND SolicitaCompra.CodProduto = " + CodProduto.ToString() + " AND SolicitaCompra.Status =" + Status.ToString()
                );
            return Gerenciador.Find<SolicitaCompra>(sb);
        }

        /// <summary>
        /// Same lookup without the status filter, so a row in any status can match; Inserir uses it
        /// when changing a status.
        /// </summary>
        public static SolicitaCompra BuscarParaRenovarData(int CodEmpresa, long CodProduto)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                " SELECT " +
                "  Id, CodEmpresa,SolicitaCompra.CodProduto,DescricaoProduto,Quantidade,Data,SolicitaCompra.Status" +
                " FROM" +
                "  SolicitaCompra" +
                "   INNER JOIN" +
                "    Produto" +
                "    ON" +
                "      Produto.CodProduto = SolicitaCompra.CodProduto " +
                " WHERE" +
                "  CodEmpresa =" + CodEmpresa.ToString() + " AND SolicitaCompra.CodProduto = " + CodProduto.ToString()
                );
            return Gerenciador.Find<SolicitaCompra>(sb);
        }

        /// <summary>
        /// Sets Quantidade to Quant as given rather than adding to it, so callers pass the total;
        /// Inserir passes the old quantity plus the new one.
        /// </summary>
        public static void AlterarQuant(SolicitaCompra Sol, int Quant)
        {
            DateTime Data = DateTime.Now;
            StringBuilder sb = new StringBuilder();
            // The date is written as yyyyMMdd HH:mm:ss, which the server reads the same whatever
            // its language. The update only matches a row that still has the given status.
            sb.Append(
                " UPDATE SolicitaCompra Set Quantidade = " + Quant.ToString() + ", Data = '" + Data.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "' WHERE CodEmpresa =" + Sol.CodEmpresa.ToString() + " AND CodProduto = " + Sol.CodProduto.ToString() + " and Id=" + Sol.Id.ToString() + " AND Status =" + Sol.Status.ToString()
                );
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sb.ToString()));
        }

        /// <summary>
        /// Sets the row's status to Sol.Status and stamps Data with the current time. Unlike the
        /// overload below, it does not require the old status to match.
        /// </summary>
        public static void AlterarStatus(SolicitaCompra Sol)
        {
            DateTime Data = DateTime.Now;
            StringBuilder sb = new StringBuilder();
            sb.Append(
                $" UPDATE SolicitaCompra Set Status = {Sol.Status}, Data = '{Data.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)}' WHERE CodEmpresa = {Sol.CodEmpresa} AND CodProduto = {Sol.CodProduto} and Id= {Sol.Id}");
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sb.ToString()));
        }

        /// <summary>
        /// Moves a row from Sol.Status to Status only while it still has Sol.Status, and leaves
        /// Data unchanged; Sol keeps its old Status value.
        /// </summary>
        public static void AlterarStatus(SolicitaCompra Sol, int Status)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                $"UPDATE SolicitaCompra Set Status={Status} WHERE CodEmpresa = {Sol.CodEmpresa} AND CodProduto = {Sol.CodProduto} and Id={Sol.Id} AND Status ={Sol.Status}");
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sb.ToString()));
        }

        /// <summary>
        /// Deletes only when company, product, status and Id all match the object.
        /// </summary>
        public static void Deletar(SolicitaCompra Sol)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                " DELETE FROM SolicitaCompra WHERE CodEmpresa = " + Sol.CodEmpresa.ToString() + " AND CodProduto = " + Sol.CodProduto.ToString() + " AND Status = " + Sol.Status.ToString() + "and Id = " + Sol.Id.ToString()
                );
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sb.ToString()));
        }

        /// <summary>
        /// Writes the object through ExecuteNonQueryObjeto in EDITAR mode, where Gravar deletes and
        /// then inserts.
        /// </summary>
        public static void EditarSugestao(SolicitaCompra sol)
        {
            DbHelper _dbHelper = new DbHelper();
            _dbHelper.ExecuteNonQueryObjeto(sol, eTipoPersistencia.EDITAR);

        }

    }
}
