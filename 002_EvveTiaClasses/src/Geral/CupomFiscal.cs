/*
 * Lists finalized sale lines from Caixa..CupomFiscal for one company and a range of days. Each
 * line is joined to the product table for fiscal product data and to the NFC-e header for the
 * access key and note number. Vendas builds one SQL text whose joins and filters depend on TipoDoc
 * and tipoConsulta. It then binds four parameters and maps the rows to CupomFiscal.
 */
using EvveTia.Classes.AcessoDados;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    public class CupomFiscal
    {
        public string NroEC { get; set; }
        public string NroCupom { get; set; }
        public int CodProduto { get; set; }
        public string CodBarra { get; set; }
        public float Quantidade { get; set; }
        public float PrecoUnitario { get; set; }
        public float PrecoTotal { get; set; }
        public float AliquotaIcms { get; set; }
        public DateTime DataHora { get; set; }
        public string CodNCM { get; set; }
        public string PisCofins { get; set; }
        public string DescricaoProduto { get; set; }
        public string CodCEST { get; set; }
        public string UniComer { get; set; }
        public string TipoDocumento { get; set; }
        
        
        
        public static List<CupomFiscal> Vendas(string TipoDoc,DateTime dataInicial, DateTime dataFinal, string numCupom, int tipoConsulta, int codEmpresa)
        {
            var sql = new StringBuilder();
            sql.Append("Select  ");
            sql.Append("Case ");
            // An ECF number starting with NFCE marks an electronic consumer note; anything else is
            // a printed coupon.
            sql.Append("  When CP.NroECF_cf NOT LIKE 'NFCE%' then ");
            sql.Append("      'CUPOM' ");
            sql.Append("  else ");
            sql.Append("      'NFCE' ");
            sql.Append("End TipoDocumento, ");
            sql.Append("Case ");
            sql.Append("  When CP.NroECF_cf NOT LIKE 'NFCE%' Then ");
            // Coupons show their own number as text; NFC-e lines show the access key instead.
            sql.Append("      cast(CP.NroCupom_cf as varchar(20)) ");
            sql.Append("  else ");
            sql.Append("      NF.ChaveNFe ");
            sql.Append("End NroCupom, ");
            sql.Append("cast(CP.CodProduto_Cf as Int) CodProduto, ");
            sql.Append("cast(CP.Quantidade_Cf as decimal(18,2))Quantidade, ");
            sql.Append("Aliquota_Cf AliquotaIcms, ");
            // Unit price is derived: a total of 10.00 over a quantity of 4 gives 2.50; a quantity
            // of 0 makes the query fail with a divide-by-zero error.
            sql.Append("(CP.PrecoTotal_Cf / CP.Quantidade_Cf) PrecoUnitario, ");
            sql.Append("CP.PrecoTotal_Cf PrecoTotal, CP.DataHora_Cf DataHora, ");
            sql.Append("PR.CodBarra,PR.CodNCM,PR.PisCofins,PR.DescricaoProduto,PR.CodCEST,PR.EmbVendaTipo as UniComer ");
            sql.Append("From Caixa..CupomFiscal CP ");
            sql.Append("Inner Join SoldarenNew..Produto PR ");
            sql.Append("On cast(CP.CodProduto_Cf as Int) = PR.CodProduto ");
            // The left join keeps lines with no NFCeCab row; their NF columns come back null.
            sql.Append("Left Join Caixa..NFCeCab NF ");
            sql.Append("On CP.NroCupom_cf = NF.NumLanc ");
            sql.Append("And CP.CodEmpresa_cf = NF.CodEmpresa ");
            // For tipoConsulta 2 the number filter becomes part of the ON clause of
            // PreVendaDevolucao, so only sales whose original pre-sale has a concluded return are
            // listed.
            if (tipoConsulta == 2 && TipoDoc == "CUPOM")
            {
                sql.AppendLine(" Inner Join PreVendaDevolucao PV \r\n                On CP.Prevenda_Cf = PV.NumPrevendaOriginal \r\n                And CP.CodEmpresa_Cf = PV.CodEmpresa \r\n                And PV.Concluida = 1 ");
                sql.Append("And cast(CP.NroCupom_cf as varchar(20)) Like @numCupom ");
            }
            else if (tipoConsulta == 2 && TipoDoc == "NFCE")
            {
                sql.AppendLine(" Inner Join PreVendaDevolucao PV \r\n                On CP.Prevenda_Cf = PV.NumPrevendaOriginal \r\n                And CP.CodEmpresa_Cf = PV.CodEmpresa \r\n                And PV.Concluida = 1 ");
                // NFC-e searches match the note number NumNf, not the access key shown in
                // NroCupom.
                sql.Append("And cast(NF.NumNf as varchar(20)) Like @numCupom ");
                sql.Append("and CP.NroECF_cf LIKE 'NFCE%' ");
            }
            // Casting to date makes the range whole days, inclusive: days 1 to 3 include day 3 at
            // 23:59.
            sql.Append("Where cast(CP.DataHora_Cf as Date) Between @dataInicial And @dataFinal ");
            // When tipoConsulta is neither 1 nor 2, or TipoDoc is neither value, no number filter
            // is added and both document kinds are kept.
            if (TipoDoc == "NFCE" && tipoConsulta == 1)
            {
                sql.Append("And cast(NF.NumNf as varchar(20)) Like @numCupom ");
                sql.Append("and CP.NroECF_cf LIKE 'NFCE%' ");
            }
            else if (TipoDoc == "CUPOM" && tipoConsulta == 1)
            {
                sql.Append("And cast(CP.NroCupom_cf as varchar(20)) Like @numCupom ");
                sql.Append("and CP.NroECF_cf NOT LIKE 'NFCE%'  ");
            }
            sql.Append("And CP.CodEmpresa_cf = @codEmpresa ");
            sql.Append("And Status_Cf = 'F' ");

            var cmd = DAL.ObjectCommand(sql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            // numCupom is a LIKE pattern, so '%' matches every number.
            cmd.Parameters.Add(DAL.ObjectParameter("@numCupom", numCupom));
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            return Gerenciador.ListT<CupomFiscal>(cmd);
        }
    }
}
