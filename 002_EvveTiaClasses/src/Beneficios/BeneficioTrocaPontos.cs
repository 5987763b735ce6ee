/*
 * Records and settles a points exchange tied to a pre-sale (prevenda) and a benefit card.
 * TrocaPontosInserir replaces the company and pre-sale's exchange row with a new one, except for
 * ITEM exchanges. Buscar looks a row up by pre-sale and BuscarEmProcesso by customer among
 * unconcluded rows. TrocaPontosFinalizar marks the row concluded and deducts its points from
 * CartoesBeneficio, and TrocaPontosRemover drops the row. Every method logs and swallows
 * exceptions, so callers see failure only as null from the lookups.
 */
using DalviZa.Db;
using DalviZa.Util;
using System;
using System.Data;

namespace EvveTia.Classes.Beneficios
{
    public class BeneficioTrocaPontos
    {
        /// <summary>
        /// One static DbHelper is shared by the instance method and all the static methods.
        /// </summary>
        private static DbHelper _db = new DbHelper();
        public int CodEmpresa { get; set; }
        public long NumPrevenda { get; set; }
        public int CodBeneficio { get; set; }
        public int CodPessoa { get; set; }
        public int CodCartao { get; set; }
        public int QtdPontos { get; set; }
        public string DescricaoItem { get; set; }
        /// <summary>
        /// TrocaPontosInserir compares this with the exact string ITEM, the same label
        /// BuscarBeneficioProduto produces.
        /// </summary>
        public string TipoTroca { get; set; }
        public decimal Valor { get; set; }
        public decimal TotalVenda { get; set; }
        public bool IsConcluido { get; set; }

        /// <summary>
        /// The argument only gates the call, and null returns without changes. The points, card and
        /// benefit used come from this instance.
        /// </summary>
        public void TrocarPontosItem(BeneficioTrocaPontos beneficioTrocaPontos)
        {
            try
            {
                if (beneficioTrocaPontos == null)
                {
                    return;
                }

                // Subtracts in SQL from the stored balance, using the same replication mode as the
                // deduction in TrocaPontosFinalizar.
                _db.ExecuteNonQuery(DbHelper.CriarComando($@"UPDATE DETNEW..CartoesBeneficio SET PontosAcum = PontosAcum - {this.QtdPontos} WHERE NumCartao = {this.CodCartao} AND CodBeneficio = {this.CodBeneficio}",
                    120, CommandType.Text), eTipoReplicacao.ConcentradoraOuPrincipal);
            }
            catch (Exception e)
            {
                Log.GerarLog(e, "FrmTrocaPontoBeneficio", "TrocarPontosItem");
            }

        }

        public static void TrocaPontosInserir(BeneficioTrocaPontos beneficioTrocaPontos)
        {
            try
            {
                if (beneficioTrocaPontos == null)
                {
                    return;
                }
                // ITEM exchanges are not stored in this table, so only discount exchanges are
                // recorded.
                if (beneficioTrocaPontos.TipoTroca != "ITEM")
                {
                    // Delete followed by insert in one command keeps at most one row per company
                    // and pre-sale. VALUES is positional and must follow the table's column order.
                    // Decimals use F format with the comma turned into a dot, so 15,50 becomes
                    // 15.50.
                    _db.ExecuteNonQuery(DbHelper.CriarComando($@"DELETE FROM DETNEW..BeneficioTrocaPontos WHERE CodEmpresa = {beneficioTrocaPontos.CodEmpresa} AND numPrevenda = {beneficioTrocaPontos.NumPrevenda};
                                                                 INSERT INTO DETNEW..BeneficioTrocaPontos VALUES({beneficioTrocaPontos.CodEmpresa}, {beneficioTrocaPontos.NumPrevenda}, {beneficioTrocaPontos.CodBeneficio}, {beneficioTrocaPontos.CodPessoa}, {beneficioTrocaPontos.CodCartao}, {beneficioTrocaPontos.QtdPontos},'{beneficioTrocaPontos.DescricaoItem?.Replace("'", "''")}', '{beneficioTrocaPontos.TipoTroca?.Replace("'", "''")}', {beneficioTrocaPontos.Valor.ToString("F").Replace(",", ".")},  {beneficioTrocaPontos.TotalVenda.ToString("F").Replace(",", ".")}, 0) ",
                       120, CommandType.Text));
                }
            }
            catch (Exception e)
            {
                Log.GerarLog(e, "FrmPrevenda", "TrocaPontosInserir");
            }
        }
        /// <summary>
        /// Drops the pre-sale's exchange row without touching card points.
        /// </summary>
        public static void TrocaPontosRemover(int codEmpresa, long numPrevenda)
        {
            try
            {
                _db.ExecuteNonQuery(DbHelper.CriarComando($@"DELETE FROM DETNEW..BeneficioTrocaPontos WHERE CodEmpresa = {codEmpresa} AND numPrevenda = {numPrevenda}",
                       120, CommandType.Text));
            }
            catch (Exception e)
            {
                Log.GerarLog(e, "FrmPrevenda", "TrocaPontosRemover");
            }

        }

        /// <summary>
        /// The row is marked concluded before points are deducted. If the second command fails, the
        /// exception is logged and the row stays concluded without a deduction. Only the deduction
        /// passes the replication mode.
        /// </summary>
        public static void TrocaPontosFinalizar(BeneficioTrocaPontos beneficioTrocaPontos)
        {
            try
            {
                if (beneficioTrocaPontos == null) return;

                _db.ExecuteNonQuery(DbHelper.CriarComando($@"UPDATE DETNEW..BeneficioTrocaPontos SET IsConcluido = 1 WHERE NumPrevenda = {beneficioTrocaPontos.NumPrevenda} AND CodEmpresa = {beneficioTrocaPontos.CodEmpresa}",
                      120, CommandType.Text));

                _db.ExecuteNonQuery(DbHelper.CriarComando($@"UPDATE DETNEW..CartoesBeneficio SET PontosAcum = PontosAcum - {beneficioTrocaPontos.QtdPontos} WHERE NumCartao = {beneficioTrocaPontos.CodCartao} AND CodBeneficio = {beneficioTrocaPontos.CodBeneficio}",
                        120, CommandType.Text), eTipoReplicacao.ConcentradoraOuPrincipal);

            }
            catch (Exception e)
            {
                Log.GerarLog(e, "SoldarenFrenteLoja", "TrocaPontosFinalizar");
            }

        }

        /// <summary>
        /// Returns null when the query throws.
        /// </summary>
        public static BeneficioTrocaPontos Buscar(int codEmpresa, long numPrevenda)
        {
            try
            {
                return _db.GetObjeto<BeneficioTrocaPontos>(DbHelper.CriarComando($@"SELECT * FROM DETNEW..BeneficioTrocaPontos WHERE CodEmpresa = {codEmpresa} AND NumPrevenda = {numPrevenda}",
                    120, CommandType.Text));
            }
            catch (Exception e)
            {

                Log.GerarLog(e, "BuscarBeneficio", "Buscar");
                return null;
            }

        }

        /// <summary>
        /// Finds the customer's unconcluded exchange in the company on any pre-sale, and returns
        /// null when the query throws.
        /// </summary>
        public static BeneficioTrocaPontos BuscarEmProcesso(int codEmpresa, int codPessoa)
        {
            try
            {
                return _db.GetObjeto<BeneficioTrocaPontos>(DbHelper.CriarComando(
                    $@"SELECT * FROM DETNEW..BeneficioTrocaPontos WHERE CodEmpresa = {codEmpresa} AND CodPessoa = {codPessoa} AND IsConcluido = 0",
                    120, CommandType.Text));
            }
            catch (Exception e)
            {
                Log.GerarLog(e, "FrmPrevenda", "BuscarEmProcesso");
                return null;
            }

        }


    }
}
