/*
 * Reads lookup lists from the Bep tables into BEP objects, one static method per query. BEP is a
 * single flat record shared by every list: each method fills only the properties its query returns
 * and leaves the rest at their defaults, so a caller must read the properties that match the
 * method it called. Each list method builds its SQL with a StringBuilder, gets a command from
 * AcessoDados.DAL, reads columns by ordinal with typed getters and returns rows in the query's
 * order. The getters are not guarded with IsDBNull, so the columns read are expected to hold no
 * NULLs.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;

namespace EvveTia.Classes.Cadastros
{
    public class BEP
    {
        /// <summary>
        /// Filled by GetLstFabricantes; CodFabric is also filled by every product query.
        /// </summary>
        public int CodFabric { get; set; }
        public string FabrFantasia { get; set; }
        public string FabrRazaoSocial { get; set; }
        public string FabrRTF { get; set; }

        /// <summary>
        /// Filled by GetLstCadastroProdutos and the three product join queries.
        /// </summary>
        public int CodProd { get; set; }
        public string NomeProd { get; set; }
        public bool Lancamento { get; set; }
        public string DescProd { get; set; }
        public string IdxNomeProd { get; set; }

        /// <summary>
        /// Filled by GetLstGruposFarmacologicos and GetLstProdutosGruposFarmacologicos.
        /// </summary>
        public int CodGrupos { get; set; }
        public string Grupo { get; set; }

        /// <summary>
        /// Filled by GetLstIndicacoesTerapeuticas and GetLstProdutosIndicacaoTerapeutica.
        /// </summary>
        public int CodIndicacao { get; set; }
        public string Indicacao { get; set; }

        /// <summary>
        /// Filled by GetLstNomesQuimicos and GetLstProdutosNomesQuimicos.
        /// </summary>
        public int CodQuimico { get; set; }
        public string NomeQuimico { get; set; }

        /// <summary>
        /// Filled only by GetLstSecaoCientifica, from Descricao and IdTabela of
        /// BEPTabelaCientificos.
        /// </summary>
        public string CientificoDescr { get; set; }
        public int CientificoId { get; set; }

        /// <summary>
        /// Returns every BepFabricante row sorted by FabrFantasia; ordinals 0 to 3 follow the
        /// SELECT list, so reordering the columns means changing the getters too.
        /// </summary>
        public static List<BEP> GetLstFabricantes()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select CodFabric,FabrFantasia, ");
            sql.Append("FabrRazaoSocial,FabrRTF ");
            sql.Append("From BepFabricante ");
            sql.Append("Order By FabrFantasia ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                // A null reader leaves the list empty rather than null; each list method repeats
                // this check.
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodFabric = reader.GetInt32(0),
                            FabrFantasia = reader.GetString(1),
                            FabrRazaoSocial = reader.GetString(2),
                            FabrRTF = reader.GetString(3)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            // Runs after the using block has closed the reader, so the command is disposed only
            // once the reader it produced is done.
            comando.Dispose();

            return lst;
        }

        public static string GetFabricanteDados(int codigoFabricante)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select FabrRTF ");
            sql.Append("From BepFabricante ");
            sql.Append("Where CodFabric = @1 ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();
            comando.Parameters.Add(AcessoDados.DAL.ObjectParameter("@1", codigoFabricante));

            return (string)AcessoDados.DAL.ExecuteScalar(comando);
        }

        /// <summary>
        /// Returns every BepNomesQuimicos row as a CodQuimico and NomeQuimico pair, sorted by
        /// NomeQuimico.
        /// </summary>
        public static List<BEP> GetLstNomesQuimicos()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("CodQuimico,NomeQuimico ");
            sql.Append("From BepNomesQuimicos ");
            sql.Append("Order By NomeQuimico ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodQuimico = reader.GetInt32(0),
                            NomeQuimico = reader.GetString(1)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// Same pattern for BepGruposFarmacologicos, sorted by Grupo; only CodGrupos and Grupo are
        /// set.
        /// </summary>
        public static List<BEP> GetLstGruposFarmacologicos()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("CodGrupos,Grupo ");
            sql.Append("From BepGruposFarmacologicos ");
            sql.Append("Order By Grupo ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodGrupos = reader.GetInt32(0),
                            Grupo = reader.GetString(1)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// Same pattern for BepIndicacoesTerapeuticas, sorted by Indicacao; only CodIndicacao and
        /// Indicacao are set.
        /// </summary>
        public static List<BEP> GetLstIndicacoesTerapeuticas()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("CodIndicacao,Indicacao ");
            sql.Append("From BepIndicacoesTerapeuticas ");
            sql.Append("Order By Indicacao ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodIndicacao = reader.GetInt32(0),
                            Indicacao = reader.GetString(1)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// Returns one BEP per BepProdutos row that passes the manufacturer filter, sorted by
        /// IdxNomeProd, with the product fields and CodFabric set.
        /// </summary>
        public static List<BEP> GetLstCadastroProdutos(string codigoFabricante = "%")
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select  ");
            sql.Append("P.CodProd,P.NomeProd,P.CodFabric,");
            sql.Append("P.Lancamento,P.DescProd,P.IdxNomeProd ");
            sql.Append("From BepProdutos P ");
            // The filter uses LIKE, so the default "%" matches every manufacturer, while a code
            // without wildcards such as "12" matches only CodFabric 12.
            sql.Append("Where P.CodFabric Like @1 ");
            sql.Append("Order By P.IdxNomeProd ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();
            comando.Parameters.Add(AcessoDados.DAL.ObjectParameter("@1", codigoFabricante));

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // Only this method strips each "* " from NomeProd, so "* Abc" becomes
                        // "Abc"; the join queries below keep the name as stored.
                        BEP entidade = new BEP()
                        {
                            CodProd = reader.GetInt32(0),
                            NomeProd = reader.GetString(1).Replace("* ", String.Empty),
                            CodFabric = reader.GetInt32(2),
                            Lancamento = reader.GetBoolean(3),
                            DescProd = reader.GetString(4),
                            IdxNomeProd = reader.GetString(5)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// The inner joins return one BEP per product and BepLigacaoQuimicos link: a product
        /// without a link is left out, and a product linked to two CodQuimico values appears twice,
        /// each with its own NomeQuimico.
        /// </summary>
        public static List<BEP> GetLstProdutosNomesQuimicos()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select  ");
            sql.Append("P.CodProd,P.NomeProd,P.CodFabric,");
            sql.Append("P.Lancamento,P.DescProd, ");
            sql.Append("P.IdxNomeProd,NQ.NomeQuimico,Q.CodQuimico ");
            sql.Append("From BepProdutos P ");
            sql.Append("Inner Join BepLigacaoQuimicos Q ");
            sql.Append("On P.CodProd = Q.CodProd ");
            sql.Append("Inner Join BEPNomesQuimicos NQ ");
            sql.Append("On Q.CodQuimico = NQ.CodQuimico ");
            // Rows of one product share its IdxNomeProd and so sort next to each other, but the
            // order among them is not fixed by the query.
            sql.Append("Order By P.IdxNomeProd ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodProd = reader.GetInt32(0),
                            NomeProd = reader.GetString(1),
                            CodFabric = reader.GetInt32(2),
                            Lancamento = reader.GetBoolean(3),
                            DescProd = reader.GetString(4),
                            IdxNomeProd = reader.GetString(5),
                            NomeQuimico = reader.GetString(6),
                            CodQuimico = reader.GetInt32(7)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// Same join shape through BepLigacaoGruposFarmacologicos: one row per product and group
        /// link with Grupo and CodGrupos set, and products without a link are left out.
        /// </summary>
        public static List<BEP> GetLstProdutosGruposFarmacologicos()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select  ");
            sql.Append("P.CodProd,P.NomeProd,P.CodFabric,");
            sql.Append("P.Lancamento,P.DescProd, ");
            sql.Append("P.IdxNomeProd,GF.Grupo,F.CodGrupos ");
            sql.Append("From BepProdutos P ");
            sql.Append("Inner Join BepLigacaoGruposFarmacologicos F ");
            sql.Append("On P.CodProd = F.CodProd ");
            sql.Append("Inner Join BEPGruposFarmacologicos GF ");
            sql.Append("On F.CodGrupos = GF.CodGrupos ");
            sql.Append("Order By P.IdxNomeProd ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodProd = reader.GetInt32(0),
                            NomeProd = reader.GetString(1),
                            CodFabric = reader.GetInt32(2),
                            Lancamento = reader.GetBoolean(3),
                            DescProd = reader.GetString(4),
                            IdxNomeProd = reader.GetString(5),
                            Grupo = reader.GetString(6),
                            CodGrupos = reader.GetInt32(7)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// Same join shape through BepLigacaoIndicacoesTerapeuticas, setting Indicacao and
        /// CodIndicacao once per link; a product with several indications appears once for each.
        /// </summary>
        public static List<BEP> GetLstProdutosIndicacaoTerapeutica()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select  ");
            sql.Append("P.CodProd,P.NomeProd,P.CodFabric,");
            sql.Append("P.Lancamento,P.DescProd, ");
            sql.Append("P.IdxNomeProd,I.Indicacao,T.CodIndicacao  ");
            sql.Append("From BepProdutos P ");
            sql.Append("Inner Join BepLigacaoIndicacoesTerapeuticas T ");
            sql.Append("On P.CodProd = T.CodProd ");
            sql.Append("Inner Join BEPIndicacoesTerapeuticas I ");
            sql.Append("On T.CodIndicacao = I.CodIndicacao ");
            sql.Append("Order By P.IdxNomeProd ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CodProd = reader.GetInt32(0),
                            NomeProd = reader.GetString(1),
                            CodFabric = reader.GetInt32(2),
                            Lancamento = reader.GetBoolean(3),
                            DescProd = reader.GetString(4),
                            IdxNomeProd = reader.GetString(5),
                            Indicacao = reader.GetString(6),
                            CodIndicacao = reader.GetInt32(7)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }

        /// <summary>
        /// Has no ORDER BY, so rows come in whatever order the database returns. The SELECT lists
        /// Descricao before IdTabela, hence GetString(0) and then GetInt32(1).
        /// </summary>
        public static List<BEP> GetLstSecaoCientifica()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select Descricao,IdTabela ");
            sql.Append("From BEPTabelaCientificos ");

            IDbCommand comando = AcessoDados.DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            List<BEP> lst = new List<BEP>();
            using (IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        BEP entidade = new BEP()
                        {
                            CientificoDescr = reader.GetString(0),
                            CientificoId = reader.GetInt32(1)
                        };

                        lst.Add(entidade);
                    }
                }
            }

            comando.Dispose();

            return lst;
        }
    }
}
