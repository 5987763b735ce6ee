/*
 * Holds commission incentives per company, product and quantity, with a fixed value, a percentage
 * and a flag for incentives by quantity sold. The Range attributes require positive values for all
 * three key parts. Salvar persists through the generic mapper in the given mode. ListaIncentivo
 * reads every incentive joined to its product and company, and Empresas returns
 * EmpresaNf.Buscar().
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;

using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;

using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdIncentivo
    {
        #region    Propriedades da Classe
        [Coluna(CHAVE_PRIMARIA = true)]
        [Range(1, int.MaxValue, ErrorMessage = "A loja deve ser informada.")]
        public long CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        [Range(1L, long.MaxValue, ErrorMessage = "O produto deve ser informado.")]
        public long CodProduto { get; set; }

        /// <summary>
        /// Qtdade is part of the key, so one product and company can have several incentives with
        /// different quantities.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        [Range(1, int.MaxValue, ErrorMessage = "A quantidade deve ser informada, deve estar entre min(1) e max(2147483647).")]
        public int Qtdade { get; set; }
        public double ComisValor { get; set; }
        public bool IncentivoQuantidade { get; set; }
        public double ComisPerc { get; set; }

        [MaxLength(250, ErrorMessage = "A observação deve conter no max(250) caracteres.")]
        public string Obs { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string CodBarra { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string NomeFant { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string TipoIncentivo { get; set; }

        /// <summary>
        /// Display text. Example: CodEmpresa 2 and NomeFant "Centro" give "2 - Centro".
        /// ListaIncentivo fills NomeFant from RazaoSocial.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string Empresa { get { return $"{this.CodEmpresa} - {this.NomeFant}"; } }

        /// <summary>
        /// Example: product 15, description "Caneta", barcode "789" give "15 - Caneta - 789".
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string InfoProdInc { get { return $"{this.CodProduto} - {this.DescricaoProduto} - {this.CodBarra}"; } }

        [Coluna(NAO_MAPEADA = true)]
        public string Fabricante { get; set; }
        #endregion Propriedades da Classe

        #region    Metodos
        public static List<EmpresaNf> Empresas()
        {
            return EmpresaNf.Buscar();
        }
        public static void Salvar(ProdIncentivo pi, eTipoPersistencia persistencia)
        {
            DbHelper banco = new DbHelper();
            banco.ExecuteNonQueryObjeto(pi, persistencia);
        }
        public static List<ProdIncentivo> ListaIncentivo()
        {
            // Incentives whose product or company row is missing are dropped by the inner joins.
            // TipoIncentivo is derived in SQL from IncentivoQuantidade: 1 gives the quantity label
            // and any other value gives GERAL. The query mixes the soldarenNEW and detnew
            // prefixes.
            string sqlQuery = "SELECT pi.CodEmpresa, pi.[CodProduto],[Qtdade],[ComisValor],[ComisPerc], pi.[Obs], p.[DescricaoProduto], p.[CodBarra] ,em.RazaoSocial as NomeFant, IncentivoQuantidade, CASE WHEN IncentivoQuantidade = 1 THEN 'INCENTIVO POR QTD. NA VENDA' ELSE 'GERAL' END AS TipoIncentivo FROM[soldarenNEW]..[ProdIncentivo] pi inner join detnew..produto p on p.CodProduto = pi.CodProduto inner join soldarenNEW..EmpresaNf em on em.CodEmpresa = pi.CodEmpresa";
            IDbCommand selectStatement = CommandSql.Select(sqlQuery);
            return Gerenciador.ListT<ProdIncentivo>(selectStatement);
        }
        #endregion Metodos
    }
}
