/*
 * Links people to benefit cards in DETNEW..CartaoPessoa. Both Buscar methods join CartoesBeneficio
 * and Beneficios to get each card's benefit description, then load the card itself through
 * CartoesBeneficio.Buscar. One returns all cards of a person; the other returns the single link
 * for a card number. Inserir and the two delete methods send SQL text through DataBaseHelper with
 * replication on.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Beneficios;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class CartaoPessoa
    {
        public long CodPessoa { get; set; }
        /// <summary>
        /// The card number is a double, so numbers of up to 15 digits keep every digit, and it
        /// goes into SQL as a whole number.
        /// </summary>
        public double NumCartao { get; set; }

        /// <summary>
        /// Filled only by the reads below, from Beneficios.Descricao.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoBen { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public CartoesBeneficio Cartao { get; set; }

        /// <summary>
        /// Because of the inner joins, a card with no CartoesBeneficio or Beneficios row is left
        /// out; a null reader gives an empty list.
        /// </summary>
        public static List<CartaoPessoa> Buscar(Int32 CodPessoa)
        {
            List<CartaoPessoa> listaCartao = new List<CartaoPessoa>();

            IDbCommand sele = DAL.ObjectCommand();
            sele.CommandText = "select CodPessoa,CartaoPessoa.NumCartao,Beneficios.Descricao from CartaoPessoa " +
                               " inner join CartoesBeneficio  " +
                               " on CartaoPessoa.NumCartao = CartoesBeneficio.NumCartao " +
                               " inner join Beneficios " +
                               " on Beneficios.CodBeneficio = CartoesBeneficio.CodBeneficio" +
                               " WHERE CodPessoa = " + CodPessoa;
            using (IDataReader dr = DAL.GetDataReader(sele))
            {
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        listaCartao.Add(new CartaoPessoa()
                        {
                            CodPessoa = Convert.ToInt32(dr[0]),
                            NumCartao = Convert.ToDouble(dr[1]),
                            DescricaoBen = Convert.ToString(dr[2]),
                            Cartao = CartoesBeneficio.Buscar(Convert.ToDouble(dr[1])),
                        });
                    }
                }
            }

            return listaCartao;
        }

        /// <summary>
        /// Retorna cartao apartir do cartao filho ou dependente
        /// </summary>
        /// <param name="NumCartao"></param>
        /// <returns></returns>
        public static CartaoPessoa Buscar(double NumCartao)
        {
            CartaoPessoa cartao = new CartaoPessoa();
            IDbCommand sele = DAL.ObjectCommand();
            sele.CommandText = "select CodPessoa,CartaoPessoa.NumCartao,Beneficios.Descricao from DETNEW..CartaoPessoa " +
                               " inner join DETNEW..CartoesBeneficio  " +
                               " on CartaoPessoa.NumCartao = CartoesBeneficio.NumCartao " +
                               " inner join DETNEW..Beneficios " +
                               " on Beneficios.CodBeneficio = CartoesBeneficio.CodBeneficio" +
                               " WHERE CartaoPessoa.NumCartao = " + Convert.ToInt64(NumCartao);
            using (IDataReader dr = DAL.GetDataReader(sele))
            {
                if (dr == null) return cartao;
                // Only the first matching row is used.
                if (dr.Read())
                {
                    cartao = new CartaoPessoa()
                    {
                        CodPessoa = dr[0].ToInt64(),
                        NumCartao = Convert.ToDouble(dr[1]),
                        DescricaoBen = Convert.ToString(dr[2]),
                        Cartao = CartoesBeneficio.Buscar(Convert.ToDouble(dr[1]))
                    };
                }
            }
            return cartao;
        }

        public static void Inserir(CartaoPessoa CartaoPes)
        {
            DataBaseHelper banco = new DataBaseHelper();
            banco.LimparParametros();
            // NumCartao is written as a long, matching how the reads select it.
            banco.ExecuteNonQuery("INSERT INTO DETNEW..CartaoPessoa(CodPessoa,NumCartao) VALUES(" + CartaoPes.CodPessoa + "," + Convert.ToInt64(CartaoPes.NumCartao) + ")", eTipoReplicacao.Sim);
        }
        public static void Excluir(CartaoPessoa CartaoPes)
        {
            DataBaseHelper banco = new DataBaseHelper();
            banco.LimparParametros();
            // Removes one person-card pair only.
            banco.ExecuteNonQuery("DELETE FROM DETNEW..CartaoPessoa WHERE CodPessoa = " + CartaoPes.CodPessoa + " AND NumCartao =" + Convert.ToInt64(CartaoPes.NumCartao), eTipoReplicacao.Sim);
        }
        public static void ExcluirPessoa(Int32 Codpessoa)
        {
            DataBaseHelper banco = new DataBaseHelper();
            banco.LimparParametros();
            // Removes every card link of the person.
            banco.ExecuteNonQuery("DELETE FROM DETNEW..CartaoPessoa WHERE CodPessoa = " + Codpessoa + " ", eTipoReplicacao.Sim);
        }
    }

}
