/*
 * Reads and writes payment methods in CAIXA..FormaPagto, card brands in caixa..BandeiraCart, and
 * chart-of-accounts links in ContabilPlanoContas. Writes to FormaPagto go through DbHelper with a
 * replication type and build SQL text by concatenation, passing text values through EscaparTexto.
 * Reads of FormaPagto go through CarregarFormasPagto, which maps columns by position and fills in
 * defaults for null values. PlanoContas uses parameterized commands through DAL and replaces a
 * company's rows by deleting them before inserting the list again.
 */
using DalviZa;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Financeiro
{
    [DataBase(NOME = "Caixa..")]
    public class FormaPagto
    {
        public int Codigo { get; set; }
        public string Descricao { get; set; }
        public string NroEcf { get; set; }
        public double Valor { get; set; }
        public long NroTransacao { get; set; }
        public string Nsu { get; set; }
        public int NumParc { get; set; }
        public int PrazoPgto { get; set; }
        public int TipoTef { get; set; }
        public double Taxa { get; set; }
        public int Gnf { get; set; }
        public int CodBand { get; set; }
        public string BandeiraCartaoSitef { get; set; }
        public Boolean IsAtiva { get; set; }
        public Boolean PermiteParcelamento { get; set; }
        public int TipoPagto { get; set; }
        public Boolean IsCarteiraDigital { get; set; }

        /// <summary>
        /// Starts the strings as empty rather than null, so the Descricao.Contains check in
        /// InserirFormaPagto and the concatenated writes still work when the caller leaves these
        /// fields unset.
        /// </summary>
        public FormaPagto()
        {
            this.Descricao = string.Empty;
            this.NroEcf = string.Empty;
            this.Nsu = string.Empty; ;
            this.Gnf = 0;
        }

        /// <summary>
        /// Doubles each single quote so the text stays inside a SQL string literal: O'BRIEN becomes
        /// O''BRIEN. Null is returned as null, and concatenating it adds nothing to the command.
        /// </summary>
        private static string EscaparTexto(string valor)
        {
            return valor?.Replace("'", "''");
        }

        /// <summary>
        /// Updates every editable column of the row whose Codigo_fp equals fp.Codigo. Taxa is
        /// formatted with "F", which gives two decimals, and any comma is changed to a dot, so 2.5
        /// under a comma-decimal culture becomes "2,50" and then "2.50". IsAtiva and
        /// IsCarteiraDigital are sent as the text True or False, while PermiteParcelamento is sent
        /// as 0 or 1.
        /// </summary>
        public static void AlterarFormaPagto(Classes.Financeiro.FormaPagto fp)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(@"UPDATE CAIXA..FormaPagto Set Descricao_fp ='" + EscaparTexto(fp.Descricao) + "',Prazo_fp =" + fp.PrazoPgto.ToString() + ", TipoTef_fp ='" + fp.TipoTef.ToString() + "',Taxa_fp =" + fp.Taxa.ToString("F").Replace(",", ".") + ",CodBand_fp =" + fp.CodBand.ToString() + ", IsAtiva = '" + fp.IsAtiva.ToString() + "', PermiteParcelamento =  '" + Convert.ToInt32(fp.PermiteParcelamento) .ToString() + "', TipoPagto = '" + fp.TipoPagto .ToString() + "', IsCarteiraDigital = '" + fp.IsCarteiraDigital.ToString() + "' WHERE Codigo_fp = " + fp.Codigo.ToString()), eTipoReplicacao.UPDATE);

        }

        /// <summary>
        /// Returns true when no association exists for this brand and payment type, and false as
        /// soon as COUNT is greater than zero. True therefore means the pair is still free to be
        /// associated.
        /// </summary>
        public static Boolean ValidaBandeiraExistente(string codBandeira, string tipoPagamento)
        {
            var validacao = true;

            if (Extension.ToInt32(DAL.ExecuteScalar(CommandSql.Select("select COUNT(*) from CAIXA..AssociacaoBandeiraSitefFp where CodBandeiraSitef = '" + EscaparTexto(codBandeira) + "' and TipoPagamento = '"+ EscaparTexto(tipoPagamento) + "';"))) > 0)
                validacao = false;

            return validacao;
        }

        /// <summary>
        /// Changes only BandeiraCartaoSitef and runs one UPDATE per item, each as a separate
        /// ExecuteNonQuery call. An empty list does nothing.
        /// </summary>
        public static void AlterarFormaPagto(List<Classes.Financeiro.FormaPagto> fps)
        {
            foreach (var fp in fps)
            {
                DbHelper dbHelper = new DbHelper();
                dbHelper.ExecuteNonQuery(DbHelper.CriarComando(string.Format("UPDATE CAIXA..FormaPagto Set BandeiraCartaoSitef = '{0}'  WHERE Codigo_fp = {1}", EscaparTexto(fp.BandeiraCartaoSitef), fp.Codigo))
                    , eTipoReplicacao.UPDATE);
            }
            
        }

        /// <summary>
        /// Inserts the row with nroFPECF_fp set to '01'. When Descricao contains CARTAO, a second
        /// UPDATE copies nroFPECF_fp from another row whose description starts with CARTAO, so card
        /// methods share that number. If no such other row exists, the subquery returns NULL and
        /// the column is set to NULL. Contains is case-sensitive and matches anywhere in the text,
        /// while the LIKE matches only at the start.
        /// </summary>
        public static void InserirFormaPagto(Classes.Financeiro.FormaPagto fp)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(@"INSERT INTO  CAIXA..FormaPagto(codigo_fp,descricao_fp,nroFPECF_fp,prazo_fp,tipotef_fp,taxa_fp,codband_fp, IsAtiva, PermiteParcelamento, TipoPagto, IsCarteiraDigital) VALUES(" + fp.Codigo.ToString() + ",'" + EscaparTexto(fp.Descricao) + "','01'," + fp.PrazoPgto.ToString() + "," + fp.TipoTef.ToString() + "," + fp.Taxa.ToString("F").Replace(",", ".") + "," + fp.CodBand.ToString() + ", '" + fp.IsAtiva.ToString() + "', " + Convert.ToInt32(fp.PermiteParcelamento).ToString() + ", " + fp.TipoPagto.ToString() + ", '" + fp.IsCarteiraDigital .ToString() + "');"), eTipoReplicacao.UPDATE);
            if (fp.Descricao.Contains("CARTAO"))
            {
                dbHelper.ExecuteNonQuery(DbHelper.CriarComando(@"UPDATE CAIXA..FormaPagto Set nroFPECF_fp =(SELECT TOP 1 nroFPECF_fp FROM CAIXA..FormaPagto where Descricao_fp LIKE'CARTAO%' AND Codigo_fp <> " + fp.Codigo.ToString() + ")  WHERE Codigo_fp =" + fp.Codigo.ToString()), eTipoReplicacao.UPDATE);
            }       
            
        }

        public static DataTable BuscarBandeiras()
        {
            DbHelper dbHelper = new DbHelper();
            return dbHelper.GetDataTable(DbHelper.CriarComando(@"select CodBandeira, Descricao,cnpjAdm from caixa..BandeiraCart"));
        }

        public static void AlterarBandeira(int CodBand, string CnpjAdm)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(@"UPDATE caixa..BandeiraCart set cnpjAdm ='" + EscaparTexto(CnpjAdm) + "' WHERE CodBandeira =" + CodBand.ToString()), eTipoReplicacao.UPDATE);
        }

        /// <summary>
        /// Returns every payment method, active or not. The column order must match the positions
        /// that CarregarFormasPagto reads.
        /// </summary>
        public static List<FormaPagto> Lista()
        {
            StringBuilder cmdsql = new StringBuilder();
            cmdsql.Append(@"Select ");
            cmdsql.Append(@"Codigo_fp as Codigo,Descricao_fp as Descricao, ");
            cmdsql.Append(@" NroFPECF_fp as NroEcf,Prazo_fp,TipoTef_fp,Taxa_fp,CodBand_fp,BandeiraCartaoSitef, IsAtiva, PermiteParcelamento, TipoPagto, IsCarteiraDigital ");
            cmdsql.Append(@"From Caixa..FormaPagto ");
            return CarregarFormasPagto(cmdsql.ToString());
        }

        public static List<FormaPagto> ListaFormaPagtoAtivas()
        {
            StringBuilder cmdsql = new StringBuilder();
            // The columns must stay in the order CarregarFormasPagto reads by index. coalesce
            // reads a null IsCarteiraDigital as false here.
            cmdsql.Append("Select  Codigo_fp as Codigo,Descricao_fp as Descricao,   NroFPECF_fp as NroEcf,Prazo_fp,TipoTef_fp,Taxa_fp,CodBand_fp,BandeiraCartaoSitef, IsAtiva, PermiteParcelamento, TipoPagto, coalesce(IsCarteiraDigital,0) as IsCarteiraDigital  From Caixa..FormaPagto WHERE IsAtiva = 1");

            return CarregarFormasPagto(cmdsql.ToString());
        }

        /// <summary>
        /// Reads columns by index 0 to 11, so both calling queries must keep the same order.
        /// Prefixing "0" turns a null or DBNull value into the text "0", which parses to 0, while a
        /// value of 30 becomes "030" and still parses to 30. Taxa is parsed with the current
        /// culture.
        /// </summary>
        private static List<FormaPagto> CarregarFormasPagto(string comando)
        {
            IDbCommand command = DAL.ObjectCommand(comando);
            List<FormaPagto> FormasPagto = new List<FormaPagto>();
            using (IDataReader rd = DAL.GetDataReader(command))
            {
                if (rd != null)
                {
                    while (rd.Read())
                    {
                        // A null IsAtiva or IsCarteiraDigital defaults to true, and a null
                        // PermiteParcelamento defaults to false. An empty or null
                        // BandeiraCartaoSitef becomes "99999", because DBNull's text form has
                        // length 0.
                        FormasPagto.Add(new FormaPagto()
                        {
                            Codigo = Convert.ToInt32(rd.GetValue(0)),
                            Descricao = Convert.ToString(rd.GetValue(1)),
                            NroEcf = Convert.ToString(rd.GetValue(2)),
                            PrazoPgto = Convert.ToInt32("0" + rd.GetValue(3)?.ToString()),
                            TipoTef = Convert.ToInt32("0" + rd.GetValue(4)?.ToString()),
                            Taxa = Convert.ToDouble("0" + rd.GetValue(5)?.ToString()),
                            CodBand = Convert.ToInt32("0" + rd.GetValue(6)?.ToString()),
                            BandeiraCartaoSitef = (rd.GetValue(7)?.ToString().Length <= 0) ? "99999" : rd.GetValue(7)?.ToString(),
                            IsAtiva = rd.IsDBNull(8) ? true : Convert.ToBoolean(rd.GetValue(8)),
                            PermiteParcelamento = rd.IsDBNull(9) ? false : Convert.ToBoolean(rd.GetValue(9)),
                            TipoPagto = Convert.ToInt32("0" + rd.GetValue(10)?.ToString()),
                            IsCarteiraDigital = rd.IsDBNull(11) ? true : Convert.ToBoolean(rd.GetValue(11))
                        });
                    }
                }
            }
            return FormasPagto ?? new List<FormaPagto>();
        }
    }

    public class PlanoContas
    {
        public int CodigoConta { get; set; }
        public string CpfCnpj { get; set; }
        public int CodigoContabilEmpresa { get; set; }
        public int CodigoFornecedor { get; set; }
        public int CodigoEmpresa { get; set; }


        /// <summary>
        /// Deletes the rows of the company given by the highest CodigoEmpresa in the list, then
        /// inserts one row per item. If the list mixes companies, only that highest company's old
        /// rows are removed. An empty list makes Max throw InvalidOperationException before
        /// anything is deleted. CpfCnpj and CodigoContabilEmpresa are not stored.
        /// </summary>
        public static void SetInsertPlanoContas(List<PlanoContas> lstPlanoContas)
        {
            StringBuilder cmdSql = new StringBuilder();
            IDbCommand cmd = DAL.ObjectCommand();
            cmdSql.Append("Delete From ContabilPlanoContas ");
            cmdSql.Append("Where CodigoEmpresa = @1 ");

            cmd.CommandText = cmdSql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1",lstPlanoContas.Max(l=> l.CodigoEmpresa)));
            DAL.ExecuteNonQuery(cmd);

            cmdSql = new StringBuilder();
            cmdSql.Append("Insert Into ContabilPlanoContas ");
            cmdSql.Append("(CodigoConta,CodigoFornecedor,CodigoEmpresa) ");
            cmdSql.Append("Values(@1,@2,@3) ");

            List<IDbCommand> lstCmd = new List<IDbCommand>();

            foreach (PlanoContas pc in lstPlanoContas)
            {
                cmd = DAL.ObjectCommand();
                cmd.CommandText = cmdSql.ToString();
                cmd.Parameters.Add(DAL.ObjectParameter("@1",pc.CodigoConta));
                cmd.Parameters.Add(DAL.ObjectParameter("@2", pc.CodigoFornecedor));
                cmd.Parameters.Add(DAL.ObjectParameter("@3", pc.CodigoEmpresa));

                lstCmd.Add(cmd);
            }
            DAL.ExecuteListCommand(lstCmd, false);
        }

        /// <summary>
        /// GetInt32 requires all three columns to be non-null integers. The method returns an empty
        /// list when there are no rows or the reader is null.
        /// </summary>
        public static List<PlanoContas> GetListPlanoContas(int codigoEmpresa)
        {
            StringBuilder cmdSql = new StringBuilder();
            cmdSql.Append("Select CodigoConta,CodigoFornecedor,CodigoEmpresa ");
            cmdSql.Append("From ContabilPlanoContas ");
            cmdSql.Append("Where CodigoEmpresa = @1 ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));

            List<PlanoContas> lstPlanoContas = new List<PlanoContas>();
            using (IDataReader rd = DAL.GetDataReader(cmd))
            {
                if (rd != null)
                {
                    while (rd.Read())
                    {
                        lstPlanoContas.Add(new PlanoContas()
                        {
                            CodigoConta = rd.GetInt32(0),
                            CodigoFornecedor = rd.GetInt32(1),
                            CodigoEmpresa = rd.GetInt32(2)
                        });
                    }
                }
            }
            return lstPlanoContas;
        }
    }
}
