/*
 * Reads and writes cash movements in CAIXA..Movimentacoes and reads movement types from
 * CAIXA..CadMovimento. Each static method creates its own helper, clears its parameters and sends
 * a SQL text command. Commands start with SET DATEFORMAT DMY so that the day-first dd/MM/yyyy
 * literals they build are read correctly. The readers map positional columns into Movimentacao
 * objects. Gravar and the Excluir overloads identify a row by store, operator, movement code,
 * sequence and a date window. EscaparSql doubles quotes in string values placed inside literals.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;

namespace EvveTia.Classes.Caixa
{
    /// <summary>
    /// One cash movement; which properties are filled depends on the query that built it, and the
    /// rest keep their defaults.
    /// </summary>
    public class Movimentacao
    {
        /// <summary>
        /// The readers fill this from the method argument, not from the row, so a search with
        /// operator 0 yields movements carrying 0.
        /// </summary>
        public int Operador { get; set; }


        public int Codigo { get; set; }

        public string Descricao { get; set; }

        public double Valor { get; set; }

        public int Completa { get; set; }

        /// <summary>
        /// The readers fill this from the date argument, not from Data_mov; Gravar stores the full
        /// timestamp.
        /// </summary>
        public DateTime Data { get; set; }

        /// <summary>
        /// Gravar treats 0 as a new movement and assigns the next number.
        /// </summary>
        public int Sequencia { get; set; }

        public string DescPadrao { get; set; }

        public int Tipo { get; set; }

        /// <summary>
        /// The readers set this to -1 when CentroCusto_mov is null, through the COALESCE in the
        /// select.
        /// </summary>
        public int CentroCusto { get; set; }

        public string Guid { get; set; }

        public bool IsPos { get; set; }


        /// <summary>
        /// Returns one day's movements for a store, from 00:00:00 to 23:59:59 of Data; an Operador
        /// of 0 or less drops the operator filter.
        /// </summary>
        public static List<Movimentacao> BuscarMovOperador(int Loja, int Operador, DateTime Data)
        {

            DataBaseHelper datahelper = new DataBaseHelper();
            datahelper.LimparParametros();
            List<Movimentacao> retorno = new List<Movimentacao>();
            // Column positions 0 to 9 in the select must stay in the order the initializer reads
            // them.
            using (IDataReader dr = datahelper.GetDataReader("SET DATEFORMAT DMY;Select CodMov_mov,Descricao_mov,Valor_mov,Completa_mov,Sequencia_mov,Tipo_cov,Nome_cov,COALESCE(CentroCusto_mov,-1),Guid_Mov,IsPos FROM CAIXA..Movimentacoes inner join CAIXA..CadMovimento on Codigo_Cov = CodMov_mov Where CodEmpresa_mov =" + Loja.ToString() + (Operador > 0 ? " and NroOperador_mov =" + Operador.ToString() : "") + " AND Data_mov BETWEEN '" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Data.ToString("dd/MM/yyyy 23:59:59") + "'", false, System.Data.CommandType.Text))
            while (dr.Read())
            {
                Movimentacao m = new Movimentacao()
                {
                    Codigo = Convert.ToInt32(dr.GetValue(0)),
                    Descricao = Convert.ToString(dr.GetValue(1)),
                    Valor = Convert.ToDouble(dr.GetValue(2)),
                    Completa = Convert.ToInt32(dr.GetValue(3)),
                    Sequencia = Convert.ToInt32(dr.GetValue(4)),
                    Tipo = Convert.ToInt32(dr.GetValue(5)),
                    DescPadrao = Convert.ToString(dr.GetValue(6)),
                    CentroCusto = Convert.ToInt32(dr.GetValue(7)),
                    Guid = Convert.ToString(dr.GetValue(8)),
                    IsPos = Convert.ToBoolean(dr.GetValue(9)),
                    Operador = Operador,
                    Data = Data
                };
                retorno.Add(m);
            }
            return retorno;
        }

        /// <summary>
        /// Lists the movement types; only Codigo, Descricao (from Nome_cov) and DescPadrao are set.
        /// </summary>
        public static List<Movimentacao> Buscar()
        {
            DataBaseHelper datahelper = new DataBaseHelper();
            datahelper.LimparParametros();
            List<Movimentacao> retorno = new List<Movimentacao>();
            using (IDataReader dr = datahelper.GetDataReader("Select Codigo_cov,Nome_cov,DescPadrao_cov FROM CAIXA..CadMovimento", false, System.Data.CommandType.Text))
            while (dr.Read())
            {
                Movimentacao m = new Movimentacao()
                {
                    Codigo = Convert.ToInt32(dr.GetValue(0)),
                    Descricao = Convert.ToString(dr.GetValue(1)),
                    DescPadrao = Convert.ToString(dr.GetValue(2))
                };
                retorno.Add(m);
            }
            return retorno;
        }

        /// <summary>
        /// Finds the first code 100 movement of the day for the store and operator whose
        /// description, from the first occurrence of cupom to its end, equals cupom. For example,
        /// "Entrega 123" with cupom "123" matches. Returns null when no row matches.
        /// </summary>
        public static Movimentacao BuscarMovDespEntrega(int loja, string cupom, int operador, DateTime dataMov)
        {
            DataBaseHelper datahelper = new DataBaseHelper();
            datahelper.LimparParametros();
            string cmd = @"SET DATEFORMAT DMY; SELECT  CodMov_mov,
                                       Descricao_mov,
                                       Valor_mov,
                                       Completa_mov,
                                       Sequencia_mov,
                                       Tipo_cov,
                                       Nome_cov,
                                       COALESCE(CentroCusto_mov, -1),
                                       Guid_Mov,
                                       IsPos
                                FROM CAIXA..Movimentacoes
                                INNER JOIN CAIXA..CadMovimento ON Codigo_Cov = CodMov_mov
                                WHERE CodEmpresa_mov = " + loja.ToString() + " AND NroOperador_mov = " + operador.ToString() + " AND Data_mov BETWEEN '" + dataMov.ToString("dd/MM/yyyy 00:00:00") + "' and '" + dataMov.ToString("dd/MM/yyyy 23:59:59") + "' AND CodMov_Mov = 100 AND substring(Descricao_mov, CHARINDEX( '" + EscaparSql(cupom) + "', Descricao_mov), len(Descricao_mov)) = '" + EscaparSql(cupom) + "'";
            Movimentacao m = null;
            // Only the first row is read, so any further matches are ignored.
            using (IDataReader dr = datahelper.GetDataReader(cmd, false, System.Data.CommandType.Text))
            if (dr.Read())
            {
                m = new Movimentacao()
                {
                    Codigo = Convert.ToInt32(dr.GetValue(0)),
                    Descricao = Convert.ToString(dr.GetValue(1)),
                    Valor = Convert.ToDouble(dr.GetValue(2)),
                    Completa = Convert.ToInt32(dr.GetValue(3)),
                    Sequencia = Convert.ToInt32(dr.GetValue(4)),
                    Tipo = Convert.ToInt32(dr.GetValue(5)),
                    DescPadrao = Convert.ToString(dr.GetValue(6)),
                    CentroCusto = Convert.ToInt32(dr.GetValue(7)),
                    Guid = Convert.ToString(dr.GetValue(8)),
                    IsPos = Convert.ToBoolean(dr.GetValue(9)),
                    Operador = operador,
                    Data = dataMov
                };
                return m;
            }
            return m; // Se entrar aqui retorna nulo
        }



        /// <summary>
        /// Deletes the movement matching store, operator, code and sequence anywhere within the
        /// calendar day of Mov.Data. The delete is sent with replication type Lojas, with the store
        /// number as the only target.
        /// </summary>
        public static void Excluir(Int32 Loja, Movimentacao Mov)
        {
            DataBaseHelper datahelper = new DataBaseHelper();
            datahelper.LimparParametros();
            datahelper.ExecuteNonQuery(String.Format("SET DATEFORMAT DMY;DELETE FROM CAIXA..Movimentacoes where CodEmpresa_mov ={0} AND nroOperador_mov = {1} AND CodMov_mov={2} AND Sequencia_mov = {3} AND Data_mov BETWEEN '{4:dd/MM/yyyy 00:00:00}' AND '{5:dd/MM/yyyy 23:59:59}'", Loja, Mov.Operador, Mov.Codigo, Mov.Sequencia, Mov.Data, Mov.Data), DalviZa.Db.eTipoReplicacao.Lojas, new int[] { Loja }, true, CommandType.Text);
        }

        /// <summary>
        /// Same match as the other overload, but it uses the exact bounds given, down to the
        /// second, instead of a whole day.
        /// </summary>
        public static void Excluir(Int32 Loja, Movimentacao Mov, DateTime dataInicial, DateTime dataFinal)
        {
            DbHelper datahelper = new DbHelper();
            datahelper.ExecuteNonQuery(DbHelper.CriarComando(String.Format("SET DATEFORMAT DMY;DELETE FROM CAIXA..Movimentacoes where CodEmpresa_mov ={0} AND nroOperador_mov = {1} AND CodMov_mov={2} AND Sequencia_mov = {3} AND Data_mov BETWEEN '{4:dd/MM/yyyy HH:mm:ss}' AND '{5:dd/MM/yyyy HH:mm:ss}'", Loja, Mov.Operador, Mov.Codigo, Mov.Sequencia, dataInicial, dataFinal), 120, CommandType.Text), DalviZa.Db.eTipoReplicacao.Lojas, new int[] { Loja }, true);
        }


        /// <summary>
        /// Saves a movement as a delete followed by an insert. Mov is passed by ref so the caller
        /// sees the sequence assigned to a new movement. Tipo and IsPos are not written.
        /// </summary>
        public static void Gravar(ref Movimentacao Mov)
        {
            DataBaseHelper datahelper = new DataBaseHelper();
            datahelper.LimparParametros();
            int Seq = Mov.Sequencia;
            string cmd = null;

            // verifica se o movimento ja existe
            if (Seq == 0)
            {
                // The next sequence is the highest for that operator on that day plus one, across
                // all stores. For example, existing 1, 2 and 5 give 6, and no rows give 1.
                Seq = Convert.ToInt32(datahelper.ExecuteScalar("SET DATEFORMAT DMY;SELECT COALESCE(Max(Sequencia_mov),0)+1 FROM CAIXA..Movimentacoes where Data_mov BETWEEN '" + Mov.Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Mov.Data.ToString("dd/MM/yyyy 23:59:59") + "' AND NroOperador_mov = " + Mov.Operador.ToString(), false, System.Data.CommandType.Text));
                Mov.Sequencia = Seq;
            }
            else
            {
                // This uses the global store number rather than a parameter, so the row removed is
                // the one the insert below replaces for this store.
                cmd = "SET DATEFORMAT DMY;DELETE FROM CAIXA..Movimentacoes where CodEmpresa_mov =" + Classes.Geral.Geral.NumeroLoja.ToString() + "  AND nroOperador_mov =" + Mov.Operador.ToString() + " AND CodMov_mov=" + Mov.Codigo.ToString() + " AND Sequencia_mov =" + Mov.Sequencia.ToString() + " AND Data_mov BETWEEN '" + Mov.Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Mov.Data.ToString("dd/MM/yyyy 23:59:59") + "'";
                datahelper.ExecuteNonQuery(cmd, DalviZa.Db.eTipoReplicacao.Local, null, true);
            }

            // Descricao and Guid go through EscaparSql and Valor through FormatarPrecoSQL. A null
            // string concatenates as empty, giving ''.
            cmd = "SET DATEFORMAT DMY;INSERT INTO CAIXA..Movimentacoes(NroOperador_mov,Data_mov,CodMov_mov,Descricao_mov,Valor_mov,Completa_mov,Sequencia_mov,CodEmpresa_mov,CentroCusto_mov,Guid_mov)" +
                  "  VALUES(" + Mov.Operador.ToString() + ",'" + Mov.Data.ToString("dd/MM/yyyy HH:mm:ss") + "'," + Mov.Codigo.ToString() + ",'" + EscaparSql(Mov.Descricao) + "','" + Classes.Geral.Geral.FormatarPrecoSQL(Mov.Valor) + "'," + Mov.Completa.ToString() + "," + Mov.Sequencia.ToString() + "," + Classes.Geral.Geral.NumeroLoja.ToString() + "," + Mov.CentroCusto.ToString() + ",'" + EscaparSql(Mov.Guid) + "')";
            datahelper.ExecuteNonQuery(cmd, DalviZa.Db.eTipoReplicacao.Local, null, true);
        }

        /// <summary>
        /// Range version of the operator search, with bounds inclusive to the second; every
        /// returned movement gets dataInicial as its Data.
        /// </summary>
        public static List<Movimentacao> BuscarMovOperador(int Loja, int Operador, DateTime dataInicial, DateTime dataFinal)
        {

            DataBaseHelper datahelper = new DataBaseHelper();
            datahelper.LimparParametros();
            List<Movimentacao> retorno = new List<Movimentacao>();
            // Placeholder {1} receives either the operator filter or an empty string.
            using (IDataReader dr = datahelper.GetDataReader(String.Format(@"SET DATEFORMAT DMY;
                                           Select CodMov_mov,
                                                  Descricao_mov,
                                                  Valor_mov,
                                                  Completa_mov,
                                                  Sequencia_mov,
                                                  Tipo_cov,
                                                  Nome_cov,
                                                  COALESCE(CentroCusto_mov, -1),
                                                  Guid_Mov, IsPos
                                           FROM CAIXA..Movimentacoes
                                           inner join CAIXA..CadMovimento on Codigo_Cov = CodMov_mov
                                           Where CodEmpresa_mov = {0}
                                           {1} 
                                           AND Data_mov BETWEEN '{2:dd/MM/yyyy HH:mm:ss}' AND '{3:dd/MM/yyyy HH:mm:ss}';", Loja, Operador > 0 ? $" and NroOperador_mov = {Operador}" : "", dataInicial, dataFinal), false, System.Data.CommandType.Text))
            while (dr.Read())
            {
                Movimentacao m = new Movimentacao()
                {
                    Codigo = Convert.ToInt32(dr.GetValue(0)),
                    Descricao = Convert.ToString(dr.GetValue(1)),
                    Valor = Convert.ToDouble(dr.GetValue(2)),
                    Completa = Convert.ToInt32(dr.GetValue(3)),
                    Sequencia = Convert.ToInt32(dr.GetValue(4)),
                    Tipo = Convert.ToInt32(dr.GetValue(5)),
                    DescPadrao = Convert.ToString(dr.GetValue(6)),
                    CentroCusto = Convert.ToInt32(dr.GetValue(7)),
                    Guid = Convert.ToString(dr.GetValue(8)),
                    IsPos = Convert.ToBoolean(dr.GetValue(9)),
                    Operador = Operador,
                    Data = dataInicial
                };
                retorno.Add(m);
            }
            return retorno;
        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted SQL literal, for example
        /// it's becomes it''s; null returns null.
        /// </summary>
        private static string EscaparSql(string valor)
        {
            return valor == null ? null : valor.Replace("'", "''");
        }
    }
}
