/*
 * Stores and reads per-product PBM price rows for a pre-sale, keyed by Identificador, NumPreVenda,
 * CodEmpresa and CodProduto. Salvar sends inserts and deletes through DbHelper's object
 * persistence. An update is done as a delete of every row sharing the Identificador, followed by a
 * fresh insert. The other methods build text SQL commands: string values pass through EscaparTexto
 * before going into quoted literals, and numeric values are formatted in directly.
 * AtualizaNumeroVendaPorIdentificador moves existing rows to a new pre-sale number, and the two
 * readers fetch either one product's row or all rows of a pre-sale.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class PreVendaInfoPrecoPbm
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Identificador { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumPreVenda { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        public decimal ValorVendaUnit { get; set; }
        public int QtdeVenda { get; set; }
        public decimal ValorDescontoUnitPbm { get; set; }
        public TipoPbm Pbm { get; set; }

        /// <summary>
        /// Returns the same instance it received. A persistencia value other than Atualizar,
        /// Incluir or Excluir throws ArgumentOutOfRangeException naming the parameter.
        /// </summary>
        public static PreVendaInfoPrecoPbm Salvar(PreVendaInfoPrecoPbm preVendaInfoPrecoPbm, eTipoPersistencia persistencia)
        {
            switch (persistencia)
            {
                case eTipoPersistencia.Atualizar:
                    // The delete matches on Identificador alone, so every row with that identifier
                    // is removed first, whatever its product or company. After an update, only
                    // this object's data remains for the identifier.
                    DeletaPorIdentificador(preVendaInfoPrecoPbm.Identificador);

                    // Incluir rather than Atualizar is passed to the helper because the old rows
                    // were just deleted, so the object goes in as a new insert.
                    new DbHelper().ExecuteNonQueryObjeto<PreVendaInfoPrecoPbm>(preVendaInfoPrecoPbm, eTipoPersistencia.Incluir, eTipoReplicacao.Normal, null, true);
                    return preVendaInfoPrecoPbm;

                case eTipoPersistencia.Incluir:
                    new DbHelper().ExecuteNonQueryObjeto<PreVendaInfoPrecoPbm>(preVendaInfoPrecoPbm, persistencia, eTipoReplicacao.Normal, null, true);
                    return preVendaInfoPrecoPbm;

                case eTipoPersistencia.Excluir:
                    new DbHelper().ExecuteNonQueryObjeto<PreVendaInfoPrecoPbm>(preVendaInfoPrecoPbm, persistencia, eTipoReplicacao.Normal, null, true);
                    return preVendaInfoPrecoPbm;

                default:
                    throw new ArgumentOutOfRangeException("persistencia", persistencia, null);
            }
        }

        /// <summary>
        /// Doubles each single quote so the text can sit inside a quoted SQL literal, and turns
        /// null into an empty string; for example a'b becomes a''b.
        /// </summary>
        private static string EscaparTexto(string valor)
        {
            return (valor ?? string.Empty).Replace("'", "''");
        }

        private static void DeletaPorIdentificador(string identificador)
        {
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("DELETE FROM [DETNEW].[dbo].[PreVendaInfoPrecoPbm] where Identificador = '" + EscaparTexto(identificador) + "';", 120, CommandType.Text), eTipoReplicacao.Normal, null, true);
        }

        public static void AtualizaNumeroVendaPorIdentificador(string identificador, int codEmpresa, long numeroPreVenda)
        {
            // Counts matching rows first so the UPDATE is only sent when at least one row exists
            // for this identifier and company.
            int reg = new DbHelper().ExecuteScalar(DbHelper.CriarComando(string.Format(@"SELECT COUNT(Identificador) FROM [DETNEW].[dbo].[PreVendaInfoPrecoPbm] where Identificador = '{0}' and CodEmpresa = {1};", EscaparTexto(identificador), codEmpresa), 120, CommandType.Text), false).ToInt32();

            if (reg > 0)
            {
                // Every row matching the identifier and company gets the new NumPreVenda, not just
                // a single product's row.
                new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(string.Format(@"UPDATE [DETNEW].[dbo].[PreVendaInfoPrecoPbm] SET NumPreVenda = {0} where Identificador = '{1}' and CodEmpresa = {2};", numeroPreVenda, EscaparTexto(identificador), codEmpresa), 120, CommandType.Text), eTipoReplicacao.Normal, null, true);
            }            
        }

        /// <summary>
        /// Identificador is not part of the filter, so the row is looked up by product, company and
        /// pre-sale number only.
        /// </summary>
        public static PreVendaInfoPrecoPbm GetPreVendaInfoPrecoPbm(long numPrevenda, int codEmpresa, long codProduto)
        {
            return new DbHelper().GetObjeto<PreVendaInfoPrecoPbm>(
                DbHelper.CriarComando(string.Format(@"SELECT [Identificador], [NumPreVenda]
      ,[CodEmpresa]
      ,[CodProduto]
      ,[ValorVendaUnit]
      ,[QtdeVenda]
      ,[ValorDescontoUnitPbm]
      ,[Pbm]
  FROM [DETNEW].[dbo].[PreVendaInfoPrecoPbm] where CodProduto = {0} and CodEmpresa = {1} and NumPreVenda = {2};", codProduto, codEmpresa, numPrevenda), 120, CommandType.Text));
        }

        public static List<PreVendaInfoPrecoPbm> GetPreVendaInfoPrecoPbms(long numPrevenda, int codEmpresa)
        {
            // Returns the rows of every product in the pre-sale for the company, whatever their
            // Identificador.
            return new DbHelper().GetListaObjetos<PreVendaInfoPrecoPbm>(
                DbHelper.CriarComando(string.Format(@"SELECT [Identificador], [NumPreVenda]
      ,[CodEmpresa]
      ,[CodProduto]
      ,[ValorVendaUnit]
      ,[QtdeVenda]
      ,[ValorDescontoUnitPbm]
      ,[Pbm]
  FROM [DETNEW].[dbo].[PreVendaInfoPrecoPbm] where  CodEmpresa = {0} and NumPreVenda = {1};", codEmpresa, numPrevenda), 120, CommandType.Text));
        }
    }
}
