/*
 * Runs the database queries that feed block 0 of the SPED fiscal file for one company and period.
 * It covers the accountant, the participants and products of finalized notes and fiscal coupons
 * (optionally with month stock), the CFOPs of entry notes, and a count of qualifying entry notes.
 * Each method builds its SQL as text, binds the dates and company code as parameters, and maps the
 * rows through Gerenciador.ListT or DAL.ExecuteScalar. All methods are static and share no state,
 * so they can be called in any order. They return ContabilContador, Pessoa, ProdutoGeral2 and
 * CFOPCad, the same types that Bloco0GerarTxt's register methods take.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using DevExpress.Utils;
using DevExpress.XtraReports.Parameters;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Produtos;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class Bloco0DadosBd
    {
        /// <summary>
        /// Loads every accountant through ListaContador and filters by company in memory. It
        /// returns the first match, or null when the company has none, so a caller must check the
        /// result before passing it to GerarReg0100.
        /// </summary>
        public static ContabilContador SpedReg0100(int codEmpresa)
        {
            List<ContabilContador> contador = ContabilContador.ListaContador().Where(l => l.CodEmpresa == codEmpresa).ToList();
            return contador.FirstOrDefault();
        }

        /// <summary>
        /// Collects the people linked to finalized ('F') entry or exit notes of the company whose
        /// DataLanc falls in the period; Between includes both the start and the end date.
        /// </summary>
        public static List<Pessoa> SpedReg0150(DateTime dataInicial, DateTime dataFinal, int codEmpresa)
        {
            StringBuilder sbPeriodoNF = new StringBuilder();
            StringBuilder sbDadosPessoaNota = new StringBuilder();

            // This column list is reused as the head of both halves of the union, and Left cuts
            // name, street, number and district to 100, 60, 10 and 60 characters.
            sbDadosPessoaNota.Append("Select Distinct ");
            sbDadosPessoaNota.Append("CP.CodPessoa, ");
            sbDadosPessoaNota.Append("CP.Cpf,CP.IE,  ");
            sbDadosPessoaNota.Append("Left(CP.Nome,100)Nome,  ");
            sbDadosPessoaNota.Append("Left(CP.Endereco,60)Endereco, ");
            sbDadosPessoaNota.Append("Left(CP.NumCasa,10)NumCasa, ");
            sbDadosPessoaNota.Append("Left(CP.Bairro,60)Bairro, ");
            sbDadosPessoaNota.Append("CP.TelFixo,  ");
            sbDadosPessoaNota.Append("CI.Nome NomeCidade,CI.UF, ");
            sbDadosPessoaNota.Append("CP.CEP,CP.CodCidade, ");
            // The country code and name are constants written into every row rather than values
            // read from Pessoa.
            sbDadosPessoaNota.Append("1058 CodPais,CP.Tipo,'BRASIL' NomePais  ");
            sbDadosPessoaNota.Append("From Pessoa CP  ");
            sbDadosPessoaNota.Append("Inner join Cidades CI  ");
            // The inner join drops any person whose CodCidade has no match in Cidades, so that
            // person never reaches the list.
            sbDadosPessoaNota.Append("On CP.CodCidade = CI.CodMunicipio ");

            sbPeriodoNF.Append(sbDadosPessoaNota);
            sbPeriodoNF.Append("Inner Join NFEntradaCab NC  ");
            sbPeriodoNF.Append("On CP.CodPessoa = NC.CodPessoa  ");
            sbPeriodoNF.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sbPeriodoNF.Append("And NC.Status = 'F'  ");
            sbPeriodoNF.Append("And NC.CodEmpresa = @codEmpresa ");

            // Union All keeps rows from both halves, and Distinct applies only within each half. A
            // person with both entry and exit notes therefore comes back twice, once from each
            // half.
            sbPeriodoNF.Append(" Union All ");

            sbPeriodoNF.Append(sbDadosPessoaNota);
            sbPeriodoNF.Append("Inner Join NFSaidaCab NC  ");
            sbPeriodoNF.Append("On CP.CodPessoa = NC.CodPessoa  ");
            sbPeriodoNF.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sbPeriodoNF.Append("And NC.Status = 'F'  ");
            sbPeriodoNF.Append("And NC.CodEmpresa = @codEmpresa ");

            var lstPartes = new List<Pessoa>();
            var lstPessoaNotas = new List<Pessoa>();

            // The command is disposed once ListT has mapped the rows into Pessoa objects.
            using (IDbCommand cmd = DAL.ObjectCommand())
            {
                cmd.CommandText = sbPeriodoNF.ToString();
                cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
                cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
                lstPessoaNotas = Gerenciador.ListT<Pessoa>(cmd);
            }

            //Distinct nao funciona no Linq por algum motivo, sao validados 46 registros dentro do Distinct e eles estao distintos
            //Os 200 registros no DataGridView esta ok, porem o Distinct nao tiro de 200 p/ 46
            lstPartes = lstPessoaNotas.Select(pe => new Pessoa()
            {
                CodPessoa = pe.CodPessoa,
                Cpf = pe.Cpf,
                IE = pe.IE,
                Nome = pe.Nome,
                Endereco = pe.Endereco,
                NumCasa = pe.NumCasa,
                Bairro = pe.Bairro,
                TelFixo = pe.TelFixo,
                UF = pe.UF,
                CodCidade = pe.CodCidade,
                CodPais = pe.CodPais,
                Tipo = pe.Tipo,
                NomePais = pe.NomePais
            }).ToList().Distinct().ToList();

            // The list is a copy holding only the fields set in the projection, so NomeCidade and
            // CEP are not carried over. Its Distinct uses Pessoa's own equality, and without an
            // Equals override every instance counts as distinct.
            return lstPartes;
        }

        /// <summary>
        /// Collects the products for register 0200 from items of finalized entry notes, from fiscal
        /// coupon items, and from one synthetic row for coupon lines with product -1. When
        /// gerarRegistrosBlocoH is true it also adds products with positive quantity in the month
        /// stock table.
        /// </summary>
        public static List<ProdutoGeral2> SpedReg0200(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa, bool gerarRegistrosBlocoH, DateTime dataInventario)
        {
            StringBuilder sbPeriodoNF = new StringBuilder();
            StringBuilder sbProdutoNota = new StringBuilder();

            sbProdutoNota.Append("Select Distinct ");
            sbProdutoNota.Append("NI.CodProduto,CP.CodBarra,  ");
            sbProdutoNota.Append("CP.DescricaoProduto,CP.CodNCM,  ");
            // A missing sale unit falls back to 'UNI' only in this branch. The coupon branch
            // passes EmbVendaTipo through unchanged, and the stock branch falls back to 'UN'.
            sbProdutoNota.Append("coalesce(CP.EmbVendaTipo,'UNI')EmbVendaTipo,PT.AliquotaIcms  ");
            sbProdutoNota.Append("From Produto CP  ");

            sbPeriodoNF.Append(sbProdutoNota);
            sbPeriodoNF.Append("Inner Join NFEntradaItens NI  ");
            sbPeriodoNF.Append("On NI.CodProduto = CP.CodProduto  ");
            sbPeriodoNF.Append("Inner Join NFEntradaCab NC  ");
            sbPeriodoNF.Append("On NI.NumLanc = NC.NumLanc  ");
            sbPeriodoNF.Append("And NI.CodEmpresa = NC.CodEmpresa  ");
            sbPeriodoNF.Append("Inner Join ProdTributacao PT  ");
            sbPeriodoNF.Append("ON PT.CodProduto =  NI.CodProduto ");
            // Tax data is matched per company, so a product with no ProdTributacao row for that
            // company is left out.
            sbPeriodoNF.Append("And PT.CodEmpresa = NI.CodEmpresa ");
            sbPeriodoNF.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sbPeriodoNF.Append("And NC.Status = 'F'  ");
            sbPeriodoNF.Append("And NC.CodEmpresa = @codigoEmpresa ");

            sbPeriodoNF.Append(" Union All ");

            // A union takes its column names from the first Select, so the aliases in later
            // branches do not change how rows map onto ProdutoGeral2.
            sbPeriodoNF.Append("Select Distinct ");
            sbPeriodoNF.Append("NI.CodProduto_Cf CodProduto,CP.CodBarra,  ");
            sbPeriodoNF.Append("CP.DescricaoProduto,CP.CodNCM,  ");
            sbPeriodoNF.Append("CP.EmbVendaTipo,PT.AliquotaIcms  ");
            sbPeriodoNF.Append("From Produto CP ");
            // Coupons are read from the Caixa database, and lines whose NroECF_cf starts with
            // 'NFCE' or whose product is -1 are excluded from this branch.
            sbPeriodoNF.Append("Inner Join Caixa..CupomFiscal NI  ");
            sbPeriodoNF.Append("On NI.CodProduto_Cf = CP.CodProduto  ");
            sbPeriodoNF.Append("Inner Join ProdTributacao PT  ");
            sbPeriodoNF.Append("ON PT.CodProduto = NI.CodProduto_Cf ");
            sbPeriodoNF.Append("And PT.CodEmpresa = NI.CodEmpresa_cf ");
            sbPeriodoNF.Append("Where NI.Status_Cf = 'F'  ");
            sbPeriodoNF.Append("And NroECF_cf NOT LIKE 'NFCE%' ");
            sbPeriodoNF.Append("And NI.CodProduto_Cf <> -1 ");
            // This also excludes coupons whose first seven ECF characters equal the company prefix
            // bound below.
            sbPeriodoNF.Append("And Left(NroECF_cf,7) <> @prefixoEcfEmpresa ");
            sbPeriodoNF.Append("And NI.DataHora_Cf Between @dataInicial And  @dataFinal ");
            sbPeriodoNF.Append("And NI.CodEmpresa_cf =  @codigoEmpresa ");

            sbPeriodoNF.Append(" Union All ");

            // A Select Distinct over constants yields at most one row. All coupon lines with
            // product -1 in the period therefore collapse into one product -1 described as
            // 'RECARGA CELULAR'.
            sbPeriodoNF.Append("Select Distinct ");
            sbPeriodoNF.Append("-1 CodigoProduto,'' CodigoBarra,  ");
            sbPeriodoNF.Append("'RECARGA CELULAR' DescricaoProduto,'' CodNCm,  ");
            sbPeriodoNF.Append("'UNI' EmbVendaTipo,0.00 AliquotaIcms  ");
            sbPeriodoNF.Append("From Caixa..CupomFiscal NI  ");
            sbPeriodoNF.Append("Where NI.Status_Cf = 'F'  ");
            sbPeriodoNF.Append("And NroECF_cf NOT LIKE 'NFCE%' ");
            sbPeriodoNF.Append("And NI.CodProduto_Cf = -1 ");
            sbPeriodoNF.Append("And Left(NroECF_cf,7) <> @prefixoEcfEmpresa ");
            sbPeriodoNF.Append("And NI.DataHora_Cf Between @dataInicial And  @dataFinal ");
            sbPeriodoNF.Append("And NI.CodEmpresa_cf =  @codigoEmpresa ");

            // The stock branch reads Historico..tmpEstoqueMes filtered only by company and
            // Quantidade > 0, with no date filter. It takes product and tax data from SoldarenNew
            // rather than from the current database.
            if (gerarRegistrosBlocoH)
            {
                // No leading space is needed here because the previous fragment already ends with
                // one.
                sbPeriodoNF.Append("Union All ");
                sbPeriodoNF.Append("Select Distinct ");
                sbPeriodoNF.Append("H.CodProduto,CP.CodBarra, ");
                sbPeriodoNF.Append("CP.DescricaoProduto,CP.CodNCm,  ");
                sbPeriodoNF.Append("isnull(CP.EmbVendaTipo,'UN')UniComer,PT.AliquotaIcms  ");
                sbPeriodoNF.Append("From Historico..tmpEstoqueMes H ");
                sbPeriodoNF.Append("Inner Join SoldarenNew..Produto CP ");
                sbPeriodoNF.Append("On H.CodProduto = CP.CodProduto ");
                sbPeriodoNF.Append("Inner Join SoldarenNew..ProdTributacao PT ");
                sbPeriodoNF.Append("On H.CodEmpresa = PT.CodEmpresa ");
                sbPeriodoNF.Append("And H.CodProduto = PT.CodProduto ");
                sbPeriodoNF.Append("Where H.CodEmpresa = @codigoEmpresa ");
                sbPeriodoNF.Append("And H.Quantidade > 0 ");
            }

            var lstProduto = new List<ProdutoGeral2>();
            var lstProdNotas = new List<ProdutoGeral2>();

            using (IDbCommand cmd = DAL.ObjectCommand(sbPeriodoNF.ToString()))
            {
                cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
                cmd.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
                // The prefix is the company code padded on the right with zeros to seven
                // characters, so 12 gives "1200000". A code longer than seven digits stays
                // unpadded and never equals the seven-character Left, so it excludes nothing.
                cmd.Parameters.Add(DAL.ObjectParameter("@prefixoEcfEmpresa", codigoEmpresa.ToString().PadRight(7, '0')));
                lstProdNotas = Gerenciador.ListT<ProdutoGeral2>(cmd);
            }

            //Distinct nao funciona no Linq por algum motivo, sao validados 46 registros dentro do Distinct e eles estao distintos
            //Os 200 registros no DataGridView esta ok, porem o Distinct nao tiro de 200 p/ 46
            //Usar PeristentBase não trabalha bem com estes Distinct do LINQ, pois com ele o numero de registros retornados é 140 a menos
            //Por conta disso, usei a classe "ProdutoGeral2" tanto no método ListT<ProdutoGeral2>(cmd) quanto aqui
            lstProduto = lstProdNotas.Select(pr => new ProdutoGeral2()
            {
                CodProduto = pr.CodProduto,
                CodBarra = pr.CodBarra,
                DescricaoProduto = pr.DescricaoProduto,
                CodNCM = pr.CodNCM,
                EmbVendaTipo = pr.EmbVendaTipo,
                AliquotaIcms = pr.AliquotaIcms
            }).ToList().Distinct().ToList();

            // As in SpedReg0150, Distinct relies on ProdutoGeral2's own equality; without an
            // Equals override every copied instance stays in the list.
            return lstProduto;
        }

        /// <summary>
        /// CFOP codes come only from finalized entry-note items in the period, and exit notes are
        /// not consulted. The inner join with CFOPCad drops any code that has no description row.
        /// </summary>
        public static List<CFOPCad> SpedReg0400(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa)
        {
            StringBuilder sbPeriodoNF = new StringBuilder();

            sbPeriodoNF.Append("Select Distinct ");
            sbPeriodoNF.Append("NI.CFOP,CC.DescricaoCFOP  ");
            sbPeriodoNF.Append("From NFEntradaItens NI  ");
            sbPeriodoNF.Append("Inner Join NFEntradaCab NC  ");
            sbPeriodoNF.Append("On NI.NumLanc = NC.NumLanc ");
            sbPeriodoNF.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sbPeriodoNF.Append("Inner join CFOPCad CC  ");
            sbPeriodoNF.Append("On NI.CFOP = CC.CFOP  ");
            sbPeriodoNF.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sbPeriodoNF.Append("And NC.Status = 'F'  ");
            sbPeriodoNF.Append("And NC.CodEmpresa = @codigoEmpresa ");

            using (IDbCommand cmd = DAL.ObjectCommand())
            {
                cmd.CommandText = sbPeriodoNF.ToString();
                cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
                cmd.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
                // Returning inside the using block still disposes the command, and ListT has read
                // all rows before that happens.
                return Gerenciador.ListT<CFOPCad>(cmd);
            }
        }

        /// <summary>
        /// Counts the company's finalized entry notes in the period that have ICMS above zero and a
        /// RegimeTrib other than 3. A result of zero means no note qualifies.
        /// </summary>
        public static int ExistSpedReg450eReg0460(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select Count(*) ");
            sb.Append("From NFEntradaCab NC ");
            sb.Append("Where NC.CodEmpresa = @codigoEmpresa ");
            sb.Append("And NC.DataLanc Between @dataInicial And @dataFinal ");
            sb.Append("And NC.Status = 'F' ");
            sb.Append("And NC.ValorIcms > 0 ");
            sb.Append("And NC.RegimeTrib <> 3");
            IDbCommand cmd = DAL.ObjectCommand(sb.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            // ExecuteScalar returns the single Count(*) cell, which Convert.ToInt32 turns into an
            // int.
            return Convert.ToInt32(DAL.ExecuteScalar(cmd));
        }
    }
}
