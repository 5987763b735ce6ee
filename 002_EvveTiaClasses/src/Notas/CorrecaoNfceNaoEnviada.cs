/*
 * Reads NFC-e items whose header has StatusNFCe 'I' for one company and moves chosen headers from
 * 'I' to 'F'. Get joins header and item rows in the CAIXA database and maps each row into a
 * CorrecaoNfceNaoEnviadaProduto. AlterarStatusNfce takes launch numbers and sends one batch of
 * updates through DbHelper. The two methods share no state. Their only link is the 'I' status,
 * which Get selects by and AlterarStatusNfce changes.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Validacoes;
using DalviZa.Db;
using DalviZa.Extensoes;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// Extends the NFC-e header with a product list. Get is static and returns its items as a
    /// separate list rather than filling Produtos.
    /// </summary>
    public class CorrecaoNfceNaoEnviada : NFCeCab
    {
        public List<CorrecaoNfceNaoEnviadaProduto> Produtos { get; set; }

        /// <summary>
        /// idLoja is formatted into the SQL as an int, so only digits reach the text. USE CAIXA
        /// switches the database for the whole batch. Header and items are joined on CodEmpresa,
        /// NumLanc and NumNF. TOP 500 has no ORDER BY, so when more than 500 items match, which
        /// ones come back is not defined.
        /// </summary>
        public static List<CorrecaoNfceNaoEnviadaProduto> Get(int idLoja)
        {
            var dt = DAL.GetDataTable(CommandSql.Select(string.Format(@"USE CAIXA;
SELECT TOP 500 NFCeItens.CodEmpresa, NFCeItens.NumLanc,  NFCeItens.NumNF,  NFCeItens.SeqItem,  NFCeItens.CodProduto,  NFCeItens.CodBarra,  NFCeItens.DescricaoProduto,
                  NFCeItens.CodNCM,  NFCeItens.CFOP,  NFCeItens.Quantidade,  NFCeItens.ValorUnitario,  NFCeItens.ValorDesconto,
				   NFCeItens.ValorProd,  NFCeItens.TotalItem,  NFCeItens.Origem,  NFCeItens.CST,
				    NFCeItens.ModBCIcms,  NFCeItens.PercRedBCIcms,  NFCeItens.ValorBCIcms,  NFCeItens.AliquotaIcms,  NFCeItens.ValorIcms,
					 NFCeItens.ModBCST,  NFCeItens.ValorBCSubstTrib, NFCeItens.AliquotaIcmsSubstTrib, NFCeItens.ValorIcmsSubstTrib,
					  NFCeItens.ValorOutro,  NFCeItens.IpiCST,  NFCeItens.IpiBaseCalculo,  NFCeItens.IpiAliquota,  NFCeItens.IpiValor,
					   NFCeItens.PisCST,  NFCeItens.PisBaseCalculo,  NFCeItens.PisAliquota,  NFCeItens.PisValor,  NFCeItens.CofinsCST,
					    NFCeItens.CofinsBaseCalculo,  NFCeItens.CofinsAliquota,  NFCeItens.CofinsValor,  NFCeItens.CodVendedor,
						 NFCeItens.ValorFrete,  NFCeItens.ValorSeguro,  NFCeItens.ValorTotTributo,  NFCeItens.UniComer,
						  NFCeItens.CEST,  NFCeItens.AliquotaFCP,  NFCeItens.ValorFCP,  NFCeItens.SerieNF,
				 NFCeCab.Status,  NFCeCab.StatusNFCe,  NFCeCab.DataEmissao,  NFCeCab.HoraEmissao
FROM NFCeCab INNER JOIN NFCeItens ON
NFCeCab.CodEmpresa = NFCeItens.CodEmpresa AND
NFCeCab.NumLanc = NFCeItens.NumLanc AND
NFCeCab.NumNF = NFCeItens.NumNF 
WHERE (NFCeCab.CodEmpresa = {0}) AND
 (NFCeCab.StatusNFCe = 'I')", idLoja)));

            // Only a subset of the selected columns is copied to each item; the others stay at
            // their defaults.
            return dt.Rows.Cast<DataRow>().Select(r => new CorrecaoNfceNaoEnviadaProduto
            {
                CodEmpresa = r["CodEmpresa"].ToInt32(),
                NumLanc = r["NumLanc"].ToInt32(),
                NumNF = r["NumNF"].ToString(),
                SeqItem = r["SeqItem"].ToInt32(),
                DataEmissao = Convert.ToDateTime(r["DataEmissao"]),
                CodProduto = r["CodProduto"].ToInt32(),
                DescricaoProduto = r["DescricaoProduto"].ToString(),
                Status = r["Status"].ToString(),
                AliquotaFCP = r["AliquotaFCP"].ToFloat(),
                AliquotaIcms = r["AliquotaIcms"].ToFloat(),
                AliquotaIcmsSubstTrib = r["AliquotaIcmsSubstTrib"].ToFloat(),
                CEST = r["CEST"].ToString(),
                CFOP = r["CFOP"].ToString(),
                CST = r["CST"].ToString(),
                CodBarra = r["CodBarra"].ToString(),
                CodNCM = r["CodNCM"].ToString(),
                CofinsAliquota = r["CofinsAliquota"].ToFloat(),
                CofinsBaseCalculo = r["CofinsBaseCalculo"].ToFloat(),
                CofinsCST = r["CofinsCST"].ToString(),
                ValorProd = r["ValorProd"].ToFloat(),
                TotalItem = r["TotalItem"].ToFloat(),
                ModBCIcms = r["ModBCIcms"].ToString(),
                PercRedBCIcms = r["PercRedBCIcms"].ToFloat(),
                ValorBCIcms = r["ValorBCIcms"].ToFloat(),
                ModBCST = r["ModBCST"].ToString(),
                ValorBCSubstTrib = r["ValorBCSubstTrib"].ToFloat(),
                ValorIcmsSubstTrib = r["ValorIcmsSubstTrib"].ToFloat(),
                ValorOutro = r["ValorOutro"].ToFloat(),
                ValorIcms = r["ValorIcms"].ToFloat(),
                Quantidade = r["Quantidade"].ToFloat(),
                ValorUnitario = r["ValorUnitario"].ToFloat(),

            }).ToList();
        }

        /// <summary>
        /// Distinct drops repeated launch numbers before the SQL is built. Each number adds its own
        /// UPDATE, and the UPDATEs run as one batch. Each one only touches headers still at 'I', so
        /// running it again changes nothing. For example, [10, 10, 11] with empresa 3 gives two
        /// UPDATE statements, for NumLanc 10 and 11 in company 3.
        /// </summary>
        public static void AlterarStatusNfce(List<Int64> lancamentos, int empresa)
        {
            var sqlCommand = lancamentos.Distinct().Aggregate(string.Empty, (current, lancamento) => current + string.Format(@"UPDATE [CAIXA]..[NFCeCab]  SET [StatusNFCe] = 'F' WHERE NUMLANC = {0} AND CODEMPRESA = {1} AND STATUSNFCE = 'I';", lancamento, empresa));

            var cmm = DalviZa.Db.DbHelper.CriarComando(sqlCommand, 120, CommandType.Text);
            // Runs the batch with the Filial replication type, passing an array whose only entry
            // is the given company.
            new DbHelper().ExecuteNonQuery(cmm, eTipoReplicacao.Filial, new[] { empresa });
        }
    }

    /// <summary>
    /// Adds no members to NFCeItens. It gives Get's result its own item type.
    /// </summary>
    public class CorrecaoNfceNaoEnviadaProduto : NFCeItens
    {
        
    }
}
