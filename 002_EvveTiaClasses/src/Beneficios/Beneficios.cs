/*
 * Reads benefit records and their per-pricing discounts through the AcessoDados.DAL reader
 * helpers, and manages a benefit's card number ranges. Each loaded Beneficios gets its BenGrupos
 * list from one extra BeneficioDescSoldaren.Buscar query per benefit. TipoPreco codes 0 to 5 pick
 * a product price in RetornaPrecoBen and a column expression in RetornaColPrecoBen, so both
 * switches must keep the same mapping. BuscarFaixas turns the benefit's sorted card numbers into
 * runs of consecutive numbers labelled "start - end", and ExcluirFaixa parses that label back to
 * delete a run. Both of those report errors through a message box instead of throwing.
 */
using System;
using EvveTia.Classes.Produtos;
using System.Collections.Generic;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Config;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;

namespace EvveTia.Classes.Beneficios
{
    /// <summary>
    /// Loading code reads columns by position, so each SELECT's column order must match the reader
    /// indexes in the object initializers.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class Beneficios
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodBeneficio { get; set; }
        public string Descricao { get; set; }
        public int TipoPreco { get; set; }
        public Single DescAdicional { get; set; }
        public int AcumPonto { get; set; }
        public Single ValorPonto { get; set; }
        /// <summary>
        /// Not read from the Beneficios query; both Buscar overloads fill it with the benefit's
        /// BeneficioDescSoldaren rows.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public List<BeneficioDescSoldaren> BenGrupos { get; set; }
        public int ConsPV { get; set; }

        /// <summary>
        /// Counts rows with the code, so any count above zero means the benefit exists.
        /// </summary>
        public static bool Existe(int CodBeneficio)
        {
            System.Data.IDbCommand comando = AcessoDados.DAL.ObjectCommand();
            comando.CommandText = "SELECT COUNT(*) From DETNEW..Beneficios where CodBeneficio =" + CodBeneficio.ToString();
            return Convert.ToInt32(AcessoDados.DAL.ExecuteScalar(comando)) > 0;
        }

        /// <summary>
        /// Returns every benefit in the order the query yields; a null reader gives an empty list
        /// rather than null.
        /// </summary>
        public static List<Beneficios> Buscar()
        {
            List<Beneficios> lstRetorno = new List<Beneficios>();

            System.Data.IDbCommand comando = AcessoDados.DAL.ObjectCommand();
            comando.CommandText = "SELECT CodBeneficio,Descricao,TipoPreco,DescAdicional,AcumPonto,ValorPonto,ConsPV " +
                            "From DETNEW..Beneficios ";
            using (System.Data.IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // Any exception while building a row, including one from the nested
                        // discount load, drops only that benefit and the loop goes on. TipoPreco
                        // is read as "0" plus the text, so DBNull gives "0" and 0, and "3" gives
                        // "03" and 3.
                        try
                        {
                            lstRetorno.Add(new Beneficios
                            {
                                CodBeneficio = Convert.ToInt32(reader[0]),
                                Descricao = Convert.ToString(reader[1]),
                                TipoPreco = Convert.ToInt32("0" + reader[2]?.ToString()),
                                DescAdicional = Convert.ToSingle(reader[3]),
                                AcumPonto = Convert.ToInt32(reader[4]),
                                ValorPonto = Convert.ToSingle(reader[5]),
                                ConsPV = Convert.ToInt32(reader[6]),
                                BenGrupos = BeneficioDescSoldaren.Buscar(Convert.ToInt32(reader[0]))
                            });
                        }
                        catch { }
                    }
                }
            }
            return lstRetorno;
        }

        /// <summary>
        /// Finds the benefit linked to the card in CartoesBeneficio. The double is converted to
        /// Int64 before it goes into the SQL text, so 123.0 becomes "123". With no match the result
        /// is a new Beneficios with CodBeneficio 0 and BenGrupos null, never null.
        /// </summary>
        public static Beneficios Buscar(Double NumCartao)
        {
            Beneficios Retorno = new Beneficios();

            System.Data.IDbCommand comando = AcessoDados.DAL.ObjectCommand();
            comando.CommandText = "SELECT CodBeneficio,Descricao,TipoPreco,DescAdicional,AcumPonto,ValorPonto,ConsPV " +
                            "From DETNEW..Beneficios Where CodBeneficio in" +
                            "(Select CodBeneficio From DETNEW..CartoesBeneficio where NumCartao =" + Convert.ToInt64(NumCartao).ToString() + ")";
            using (System.Data.IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    // Only the first row is used if the card appears under more than one benefit.
                    if (reader.Read())
                    {
                        Retorno = new Beneficios
                        {
                            CodBeneficio = Convert.ToInt32(reader[0]),
                            Descricao = Convert.ToString(reader[1]),
                            TipoPreco = Convert.ToInt32("0" + reader[2]?.ToString()),
                            DescAdicional = Convert.ToSingle(reader[3]),
                            AcumPonto = Convert.ToInt32(reader[4]),
                            ValorPonto = Convert.ToSingle(reader[5]),
                            ConsPV = Convert.ToInt32(reader[6]),
                            BenGrupos = BeneficioDescSoldaren.Buscar(Convert.ToInt32(reader[0]))
                        };
                    }
                }
            }

            return Retorno;
        }

        /// <summary>
        /// Any code outside 0 to 5 returns 0, so a caller cannot tell an unknown code from a zero
        /// price.
        /// </summary>
        public static decimal RetornaPrecoBen(Beneficios Ben, ProdutoGeral Prd)
        {
            switch (Ben.TipoPreco)
            {
                case 0:
                    return Prd.BProdPreco.PrecoMaximo.ToDecimal();
                case 1:
                    return Prd.BProdPreco.PrecoVenda.ToDecimal();
                case 2:
                    return Prd.BProdPreco.PrecoVenda2.ToDecimal();
                case 3:
                    return Prd.BProdPreco.PrecoVenda3.ToDecimal();
                case 4:
                    return Prd.BProdPreco.PrecoVenda4.ToDecimal();
                case 5:
                    // Code 5 falls back to PrecoVenda when PrecoCusto is zero or negative; with
                    // cost 0 and PrecoVenda 12.50 it returns 12.50.
                    return (Prd.BProdPreco.PrecoCusto.ToDecimal() > 0 ? Prd.BProdPreco.PrecoCusto.ToDecimal() : Prd.BProdPreco.PrecoVenda.ToDecimal());
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Uses the same codes as RetornaPrecoBen, but code 5 names only PrecoCusto without the
        /// PrecoVenda fallback, and unknown codes give an empty string.
        /// </summary>
        public static string RetornaColPrecoBen(Beneficios Ben)
        {
            switch (Ben.TipoPreco)
            {
                case 0:
                    return "BProdPreco.PrecoMaximo";
                case 1:
                    return "BProdPreco.PrecoVenda";
                case 2:
                    return "BProdPreco.PrecoVenda2";
                case 3:
                    return "BProdPreco.PrecoVenda3";
                case 4:
                    return "BProdPreco.PrecoVenda4";
                case 5:
                    return "BProdPreco.PrecoCusto";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Groups the benefit's card numbers, read in ascending order, into runs of consecutive
        /// numbers and returns one row per run with its label and the count of its cards not found
        /// in CartaoPessoa. Example: cards 5, 6, 7, 10, 11 give "5 - 7" and "10 - 11"; a benefit
        /// with no cards gives an empty table with both columns.
        /// </summary>
        public static System.Data.DataTable BuscarFaixas(int CodBeneficio)
        {
            int vFaixaInicial = 0;
            int vFaixaFinal = 0;

            int vNumCartao = 0;

            System.Data.DataTable Retorno = new System.Data.DataTable();

            Retorno.Columns.Add("Faixa", typeof(string));
            Retorno.Columns.Add("Disponivel", typeof(string));

            try
            {
                System.Data.IDbCommand comando = AcessoDados.DAL.ObjectCommand();
                comando.CommandText = "select NumCartao from DETNEW..CartoesBeneficio where CodBeneficio =" + CodBeneficio.ToString() + " order by NumCartao ";
                using (System.Data.IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
                {
                    if (reader != null)
                    {
                        while (reader.Read())
                        {
                            // vNumCartao is 0 only before the first card is read, so the first
                            // number opens the first run.
                            if (vNumCartao == 0)
                            {
                                vFaixaInicial = Convert.ToInt32(reader.GetValue(0));
                            }
                            // A number more than one above the previous card ends the current run.
                            // With previous card 7, card 10 passes 10 > 8, so "5 - 7" is written
                            // and 10 starts the next run; card 11 fails 11 > 11 and extends it.
                            if (Convert.ToInt32(reader.GetValue(0)) > vNumCartao + 1)
                            {
                                vFaixaFinal = vNumCartao;

                                // On the first card the test above can also pass (5 > 0 + 1) while
                                // vNumCartao is still 0, and this guard keeps that empty run from
                                // being written.
                                if (vNumCartao > 0)
                                {
                                    System.Data.DataRow row = Retorno.NewRow();
                                    row["Faixa"] = vFaixaInicial.ToString() + " - " + vFaixaFinal.ToString();
                                    // The count is a second query per run, limited to the run's
                                    // bounds and excluding numbers present in CartaoPessoa.
                                    row["Disponivel"] = AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("select COUNT(*) from DETNEW..CartoesBeneficio where CodBeneficio =" + CodBeneficio.ToString() +
                                        " and NumCartao >= " + vFaixaInicial.ToString() +
                                        " and NumCartao<= " + vFaixaFinal.ToString() +
                                        " and NumCartao not in(select NumCartao from CartaoPessoa)"));

                                    Retorno.Rows.Add(row);
                                }

                                vFaixaInicial = Convert.ToInt32(reader.GetValue(0));
                            }

                            vNumCartao = Convert.ToInt32(reader.GetValue(0));

                        }
                        // The last run never meets a gap inside the loop, so it is closed here
                        // from the last card read; with no cards vNumCartao stays 0 and no row is
                        // added.
                        vFaixaFinal = vNumCartao;
                        if (vNumCartao > 0)
                        {
                            System.Data.DataRow row = Retorno.NewRow();
                            row["Faixa"] = (vFaixaInicial.ToString() + " - " + vFaixaFinal.ToString());
                            row["Disponivel"] = AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("select COUNT(*) from DETNEW..CartoesBeneficio where CodBeneficio =" + CodBeneficio.ToString() +
                                " and NumCartao >= " + vFaixaInicial.ToString() +
                                " and NumCartao<= " + vFaixaFinal.ToString() +
                                " and NumCartao not in(select NumCartao from CartaoPessoa)"));

                            Retorno.Rows.Add(row);
                        }
                    }
                }
            }
            catch (Exception Erro)
            {
                // The error is shown to the user and the rows built so far are still returned.
                Geral.Geral.Message.Show("Rotina BuscarFaixas - Erro " + Erro.Message, TipoMensagem.Information);
            }

            return Retorno;
        }

        /// <summary>
        /// Expects Faixa in the "start - end" form written by BuscarFaixas and removes that range
        /// of the benefit's cards, unlinking them from people first when some are linked.
        /// </summary>
        public static void ExcluirFaixa(int CodBeneficio, string Faixa)
        {
            try
            {
                int FaixaInicial = 0;
                int FaixaFinal = 0;

                // Splitting "5 - 7" on '-' gives "5 " and " 7"; Convert.ToInt32 accepts the
                // surrounding spaces.
                string[] vFaixas = Faixa.Split('-');
                FaixaInicial = Convert.ToInt32(vFaixas[0]);
                FaixaFinal = Convert.ToInt32(vFaixas[1]);

                // Counts only cards in the range that are linked in CartaoPessoa; with none, the
                // cards are deleted without asking.
                int Qtd = Convert.ToInt32(AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("select COUNT(*) from DETNEW..CartoesBeneficio where CodBeneficio =" + CodBeneficio.ToString() +
                                " and NumCartao >= " + FaixaInicial.ToString() +
                                " and NumCartao<= " + FaixaFinal.ToString() +
                                " and NumCartao in(select NumCartao from CartaoPessoa)")));

                if(Qtd > 0)
                {
                    // Answering No leaves both tables untouched.
                    if(Geral.Geral.Message.Show("Existem " + Qtd.ToString() + " cartões nessa faixa, vinculados a pessoas. Deseja realmente excluir, desvinculando assim os clientes do beneficio?" ,TipoMensagem.Question,Mensagem.Question) == Convert.ToByte(ButoesMensagem.No))
                    {
                        return;
                    }

                    // The CartaoPessoa rows are deleted first because their subquery selects the
                    // range from CartoesBeneficio; after the second delete that subquery would
                    // match nothing.
                    AcessoDados.DAL.ExecuteNonQuery(AcessoDados.CommandSql.Select("DELETE FROM DETNEW..CartaoPessoa WHERE NumCartao IN" +
                        "(select NumCartao from DETNEW..CartoesBeneficio where CodBeneficio =" + CodBeneficio.ToString() +
                                " and NumCartao >= " + FaixaInicial.ToString() +
                                " and NumCartao<= " + FaixaFinal.ToString() + ") "));
                }
                // Deletes every card of the benefit between the bounds, both inclusive.
                AcessoDados.DAL.ExecuteNonQuery(AcessoDados.CommandSql.Select("DELETE from DETNEW..CartoesBeneficio where CodBeneficio =" + CodBeneficio.ToString() +
                                " and NumCartao >= " + FaixaInicial.ToString() +
                                " and NumCartao<= " + FaixaFinal.ToString() + " "));
            }
            catch (Exception Erro)
            {
                Geral.Geral.Message.Show("Rotina ExcluirFaixa - Erro " + Erro.Message, TipoMensagem.Information);
            }

        }

        /// <summary>
        /// Looks up the description by code; a missing benefit or a null scalar gives an empty
        /// string.
        /// </summary>
        public static string ObterNomeBeneficio(int codBeneficio)
        {
            string sql = "select Descricao from DETNEW..Beneficios where CodBeneficio = " + codBeneficio;
            var dbHelper = new DbHelper();
            var cmd = DbHelper.CriarComando(sql);
            string nomeBeneficio = dbHelper.ExecuteScalar(cmd, false)?.ToString() ?? "";
            return nomeBeneficio;
        }
    }

    /// <summary>
    /// One row per benefit and pricing code: CodBeneficio and CodPrecificacao are both marked as
    /// key columns, while DescricaoPrecificacao is marked NAO_MAPEADA and is filled only by Buscar
    /// from ProdPrecificacao.
    /// </summary>
    public class BeneficioDescSoldaren
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodBeneficio { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPrecificacao { get; set; }
        public Single DescAdicional { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoPrecificacao { get; set; }

        /// <summary>
        /// The LEFT JOIN keeps discount rows whose pricing code has no ProdPrecificacao row; their
        /// description then comes back as an empty string. A row that fails conversion is skipped.
        /// </summary>
        public static List<BeneficioDescSoldaren> Buscar(int CodBeneficio)
        {
            List<BeneficioDescSoldaren> lstRetorno = new List<BeneficioDescSoldaren>();

            System.Data.IDbCommand comando = AcessoDados.DAL.ObjectCommand();
            comando.CommandText = "SELECT CodBeneficio,BeneficioDescSoldaren.CodPrecificacao,DescAdicional,DescricaoPrecificacao " +
                            "From DETNEW..BeneficioDescSoldaren LEFT JOIN DETNEW..ProdPrecificacao " +
                            "on ProdPrecificacao.CodPrecificacao = BeneficioDescSoldaren.CodPrecificacao " +
                            "WHERE CodBeneficio =" + CodBeneficio.ToString();
            using (System.Data.IDataReader reader = AcessoDados.DAL.GetDataReader(comando))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        try
                        {
                            lstRetorno.Add(new BeneficioDescSoldaren
                            {
                                CodBeneficio = Convert.ToInt32(reader[0]),
                                CodPrecificacao = Convert.ToInt32(reader[1]),
                                DescAdicional = Convert.ToSingle(reader[2]),
                                DescricaoPrecificacao = Convert.ToString(reader[3])
                            });
                        }
                        catch { }
                    }
                }
            }

            return lstRetorno;
        }

        /// <summary>
        /// Removes all discount rows of the benefit through DbHelper with GeraUnica replication,
        /// unlike the readers above, which go through AcessoDados.DAL.
        /// </summary>
        public static void Excluir(int CodBeneficio)
        {
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("DELETE from DETNEW..BeneficioDescSoldaren WHERE CodBeneficio =" + CodBeneficio.ToString()),eTipoReplicacao.GeraUnica);
        }

        /// <summary>
        /// Hands the whole list to DbHelper.ExecuteNonQueryLista in one call with Normal
        /// persistence and GeraUnica replication.
        /// </summary>
        public static void Gravar(List<BeneficioDescSoldaren> Gm)
        {
            new DbHelper().ExecuteNonQueryLista(Gm,eTipoPersistencia.Normal, eTipoReplicacao.GeraUnica);
        }
    }

}
