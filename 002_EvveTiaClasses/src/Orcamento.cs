/*
 * Returns the data for printing a quote (pre-sale) as a DataTable, with one row per product line
 * of the given pre-sale and company. Each row also carries the customer, company, city and e-mail
 * data. The Orcamento properties mirror the query's column aliases, but ConsultarInformacoes does
 * not fill them.
 */
using DalviZa.Db;
using System;
using System.Data;

namespace EvveTia.Classes
{
    public class Orcamento
    {
        public int CodEmpresa { get; set; }
        public string RazaoSocial { get; set; }
        public long NumPreVenda { get; set; }
        public string Nome { get; set; }
        public string TelFixo { get; set; }
        public string TelCelular { get; set; }
        public string Endereco { get; set; }
        public int CodPessoa { get; set; }
        public DateTime Data { get; set; }
        public string DescricaoProduto { get; set; }
        public long CodProduto { get; set; }
        public int QuantSol { get; set; }
        public decimal PrecoMaximo { get; set; }
        public decimal Liquido { get; set; }
        public decimal TotalDesconto { get; set; }
        public decimal Total_Produto { get; set; }
        public string Telefone { get; set; }
        public string CEP { get; set; }
        public string Cnpj { get; set; }
        public string EnderecoEmpresa { get; set; }
        public string BairroEmpresa { get; set; }
        public string Cidade { get; set; }
        public string Email { get; set; }
        public string UFEmpresa { get; set; }
        public string NumCasa { get; set; }

        /// <summary>
        /// The customer name comes from PV.NomePessoa when CodPessoa is 1 or less. Otherwise it
        /// comes from the Pessoa table, which is left-joined, so a missing customer still yields
        /// rows. The company, e-mail and city joins are inner joins, so if any of them has no match
        /// no rows are returned. Example: Preco 10, PLiquido 8, QuantSol 3 gives TotalDesconto 30 -
        /// 24 = 6 and TOTAL_PRODUTO 24.
        /// </summary>
        public static DataTable ConsultarInformacoes(int codEmpresa, long numPreVenda)
        {
            System.Data.IDbCommand cmd = DbHelper.CriarComando(@"
SELECT EmpresaNf.CodEmpresa,
       EmpresaNf.RazaoSocial,
       PV.NumPrevenda, 
       (CASE WHEN PV.CodPessoa<= 1 THEN PV.NomePessoa ELSE Pessoa.Nome END) as Nome,
       Pessoa.TelFixo,
       Pessoa.TelCelular,
       Pessoa.Endereco,
       PV.CodPessoa,
       PV.Data,
       P.CodProduto,
       P.DescricaoProduto, 
       PVP.QuantSol,
       PVP.Preco as PrecoMaximo,
       PVP.PLiquido as Liquido,
       (PVP.Preco * PVP.QuantSol ) - (PVP.PLiquido * PVP.QuantSol) as TotalDesconto,
       (PVP.PLiquido * PVP.QuantSol) AS TOTAL_PRODUTO,
       EmpresaNf.Telefone,
       EmpresaNf.CEP,
       EmpresaNf.Cnpj,
       EmpresaNf.Endereco as EnderecoEmpresa,
       EmpresaNf.NumCasa,
       EmpresaNf.Bairro as BairroEmpresa,
       Cidades.UF  as UFEmpresa,
       Cidades.Nome as Cidade,
       Email.Endereco as Email
       
FROM DETNEW..PreVenda PV
INNER JOIN DETNEW..PreVendaProd PVP ON PVP.NumPrevenda = PV.NumPrevenda and pv.CodEmpresa = @codEmpresa
INNER JOIN DETNEW..Produto P ON P.CodProduto = PVP.CodProduto
left JOIN DETNEW..Pessoa Pessoa on Pessoa.CodPessoa = PV.CodPessoa
inner join detnew..EmpresaNf on EmpresaNf.CodEmpresa = PV.CodEmpresa
inner join DETNEW..Email on Email.Id = EmpresaNf.IdEmail
inner join [DETNEW].[dbo].[Cidades] on Cidades.CodMunicipio =  EmpresaNf.[CodCidade]  

WHERE PV.NumPrevenda in ( @numPreVenda ) 
AND PV.CodEmpresa = @codEmpresa
", 120, System.Data.CommandType.Text);

            cmd.AddParametros("@codEmpresa", codEmpresa);
            // The IN list holds this single parameter, so it acts as an equality test on one
            // pre-sale number.
            cmd.AddParametros("@numPreVenda", numPreVenda);

            return new DbHelper().GetDataTable(cmd);
        }
    }
}
