/*
 * Reads and writes daily time-clock rows in Historico..ControlePonto, joined to
 * DETNEW..Funcionario for names, schedules and the company or location code. Every query is built
 * as text, with dates written day-first and run after SET DATEFORMAT DMY so the server reads them
 * that way. Times are handled as minutes: worked minutes come from the four punches, and scheduled
 * minutes run from HoraEnt to HoraSai minus Intervalo hours. The write methods call Buscar first
 * to choose between INSERT and UPDATE. BuscarDia may insert empty zero-time rows for Status 0
 * employees before it lists the day.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Financeiro
{
    [DataBase(NOME = "DETNEW..")]
    public class ControlePonto
    {
        /// <summary>
        /// CodFuncionario and Data together form the key, and every UPDATE in this class matches on
        /// both.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public Int64 CodFuncionario { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public DateTime Data { get; set; }
        /// <summary>
        /// A zero TimeSpan means the punch has not been recorded. LancarHorario and
        /// LancarEventosPeriodo test for it by comparing ToString() with "00:00:00", and the read
        /// queries turn NULL times into that value with COALESCE.
        /// </summary>
        public TimeSpan Entrada { get; set; }
        public TimeSpan SaidaAlm { get; set; }
        public TimeSpan RetAlm { get; set; }
        public TimeSpan Saida { get; set; }
        /// <summary>
        /// The queries treat 0 or NULL as no reason code. BuscarAlertas counts 1 in its Folga
        /// column and any value above 1 in its Faltou column, and the hour-bank query handles 3, 4
        /// and 9 separately.
        /// </summary>
        public Int32 MtvFalta { get; set; }
        public string JustFalta { get; set; }
        public string Obs { get; set; }
        /// <summary>
        /// AlterarConf writes it in bulk; AlterarHorario and LancarEventosPeriodo copy it as given.
        /// </summary>
        public Int32 Conf { get; set; }
        /// <summary>
        /// Only the SELECTs fill this, with worked minutes: Entrada to SaidaAlm plus RetAlm to
        /// Saida.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public Int32 Horas { get; set; }
        /// <summary>
        /// Scheduled minutes taken from the employee record: HoraEnt to HoraSai minus Intervalo
        /// times 60.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float Jornada { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Nome { get; set; }
        /// <summary>
        /// The read queries fill this from Funcionario. AlterarHorario and AlterarConf pass it to
        /// ExecuteNonQuery, so objects handed to them should come from BuscarDia or Buscar.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public Int32 CodEmpresa { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string HorasAcum { get; set; }

        /// <summary>
        /// Creates an all-zero punch row for the given day for each Status 0 employee of the
        /// company that has no row on that date yet. Because of the NOT IN guard, calling it again
        /// adds nothing for employees already present.
        /// </summary>
        private static void InserirOutrosFuncDia(DateTime Data, int CodEmpresa)
        {
            // The date is written as dd/MM/yyyy in both the inserted value and the existence
            // check. Both depend on the DMY setting at the start of the same batch.
            var query = "SET DATEFORMAT DMY;" + "INSERT INTO Historico..controleponto(CodFuncionario,Data,Entrada,SaidaAlm,RetAlm,Saida) SELECT CodFuncionario,'" + Data.ToString("dd/MM/yyyy") + "','00:00:00','00:00:00','00:00:00','00:00:00'"
                + " FROM DETNEW..Funcionario WHERE CodEmpresa = " + CodEmpresa.ToString()
                + " AND Status =0 AND CodFuncionario Not IN(Select CodFuncionario From Historico..ControlePonto where cast(Data as date) ='" + Data.ToString("dd/MM/yyyy") + "')";
            if (!string.IsNullOrEmpty(query))
            {
                DataBaseHelper dt = new DataBaseHelper();
                dt.LimparParametros();
                dt.ExecuteNonQuery(query, eTipoReplicacao.INSERT, new int[] { CodEmpresa });
            }
        }
        /// <summary>
        /// Does the same fill-in as InserirOutrosFuncDia, but matches the CodEmpresa argument
        /// against Funcionario.Local instead of the company code.
        /// </summary>
        private static void InserirOutrosFuncLocalDia(DateTime Data, int CodEmpresa)
        {
            var query = "SET DATEFORMAT DMY;" + "INSERT INTO Historico..controleponto(CodFuncionario,Data,Entrada,SaidaAlm,RetAlm,Saida) SELECT CodFuncionario,'" + Data.ToString("dd/MM/yyyy") + "','00:00:00','00:00:00','00:00:00','00:00:00'"
                + " FROM DETNEW..Funcionario WHERE Local = " + CodEmpresa.ToString()
                + " AND Status =0 AND CodFuncionario Not IN(Select CodFuncionario From Historico..ControlePonto where cast(Data as date) ='" + Data.ToString("dd/MM/yyyy") + "')";
            if (!string.IsNullOrEmpty(query))
            {
                DataBaseHelper dt = new DataBaseHelper();
                dt.LimparParametros();
                dt.ExecuteNonQuery(query, eTipoReplicacao.INSERT, new int[] { CodEmpresa });
            }
        }
        /// <summary>
        /// Returns one hour-bank balance per employee over Data..DataFinal. The balance adds the
        /// positive daily differences and the previous month's HorasExtra from BancoHorasPonto,
        /// then subtracts the shortfall on MtvFalta 9 days.
        /// </summary>
        public static Dictionary<Int64, double> BuscarHorasExtraAC(string Filtro, DateTime Data,DateTime DataFinal)
        {
            Dictionary<Int64, double> dic = new Dictionary<Int64, double>();
            Int64 codFunc = 0;
            double horas = 0;
            // The query has three levels. The innermost computes Horas and Jornada for each punch
            // row. The middle groups by employee, reason and day: horasExtras is Horas - Jornada,
            // or -Jornada when the reason is 3, 4 or 9 and nothing was worked, or 0 for any other
            // reason with nothing worked. The outer level sums positive days into AcumHorasExtra,
            // negates MtvFalta 9 days into HorasExtrasComp, and keeps the largest previous-month
            // balance as HorasMesAnt.
            string Query = "SET DATEFORMAT DMY;SELECT  CodFuncionario, SUM(CASE WHEN HorasExtras > 0 THEN HorasExtras ELSE 0 END) as AcumHorasExtra,"
            +"SUM(CASE WHEN MtvFalta = 9 THEN HorasExtras*-1 ELSE 0 END) As HorasExtrasComp,"
            + "   MAX(HorasMesAnt) as HorasMesAnt   "
       + "from "
       + "(   "
       + "SELECT   "
       + "CodFuncionario, MtvFalta, data,   "
       + "COALESCE((SELECT TOP 1 HorasExtra FROM Historico..BancoHorasPonto where CodFuncionario = res.Codfuncionario and Mes = MONTH(Dateadd(month, -1, res.Data)) and Ano = YEAR(Dateadd(month, -1, res.Data))), 0) as HorasMesAnt,   "
       + "SUM(case when  MtvFalta in (3, 4, 9) and COALESCE(Horas, 0) = 0 then coalesce(Horas, 0) - Jornada "
                           + "            else case when COALESCE(MtvFalta, 0) not in (0, 3, 4, 9) and COALESCE(Horas,0) = 0 then 0 "
                           + "            else  coalesce(Horas, 0) - Jornada   end end ) "
                           + "            as horasExtras  "
       + "FROM  "
       + "(   "
       + "select ControlePonto.SaidaAlm, ControlePonto.RetAlm, ControlePonto.Entrada, ControlePonto.Saida "
                           + "            , ControlePonto.Data, Funcionario.CodEmpresa, Funcionario.CPF, Funcionario.Cargo, Funcionario.CodFuncionario "
                           + "            , Funcionario.Nome "
                           + "            , datediff(MINUTE, entrada, saidaalm) + datediff(MINUTE, retalm, saida) as Horas, coalesce(MtvFalta, 0) as MtvFalta "
                           + "            , coalesce(JustFalta, '')JustFalta, coalesce(controleponto.Obs, '')Obs, Conf, "
                           + "            datediff(MINUTE, HoraEnt, HoraSai) - (Intervalo * 60) as Jornada  FROM Historico..ControlePonto  inner join DETNEW..Funcionario on Funcionario.CodFuncionario = controleponto.CodFuncionario  "
       + "WHERE cast(Data as date) Between '" + Data.ToString("dd/MM/yyyy") + " 00:00:00' AND '" + DataFinal.ToString("dd/MM/yyyy") + " 23:59:59' ";
            // Filtro is spliced into the innermost WHERE after the date range. It must be empty or
            // start with AND, and it can use Funcionario and ControlePonto columns.
            Query += Filtro;
            Query += " ) as res  group by CodFuncionario,MtvFalta,data )as resu group by CodFuncionario";
            using (var dr = new DbHelper().GetDataReader(DbHelper.CriarComando(Query,120,System.Data.CommandType.Text),false))
            {
            while (dr.Read())
            {
                codFunc = Convert.ToInt64(dr.GetValue(0));
                // The columns are 0 CodFuncionario, 1 AcumHorasExtra, 2 HorasExtrasComp and 3
                // HorasMesAnt. Example: one day with 540 minutes worked against a 480 Jornada adds
                // 60. One MtvFalta 9 day with no punches gives -480, so HorasExtrasComp is 480.
                // With HorasMesAnt at 0, the balance is 60 + 0 - 480 = -420.
                horas = Convert.ToDouble(dr.GetValue(1)) +Convert.ToDouble(dr.GetValue(3)) - Convert.ToDouble(dr.GetValue(2));
                // The outer GROUP BY already returns one row per employee, so this guard only
                // keeps the first value if a code were ever repeated.
                if(!dic.ContainsKey(codFunc))
                {
                    dic.Add(codFunc, horas);
                }
                
            }
            }
            return dic;

        }
        
        /// <summary>
        /// Lists punch rows with names and minute totals, ordered by date and then name. Filtros is
        /// appended right after the join, so it must carry the WHERE keyword and every condition,
        /// including the date.
        /// </summary>
        public static List<ControlePonto> BuscarDia(string Filtros, DateTime Data, int CodEmpresa)
        {
            // The else belongs to the inner if, so neither fill-in insert runs when NumeroLoja is
            // 0 or less. When one does run, it uses the Data and CodEmpresa arguments, which
            // should match what Filtros selects.
            if (Geral.Geral.NumeroLoja > 0)
                if (Filtros.Contains("AND Funcionario.Local ="))
                {
                    InserirOutrosFuncLocalDia(Data, CodEmpresa);
                }
                else
                {
                    InserirOutrosFuncDia(Data, CodEmpresa);
                }
            
            StringBuilder b = new StringBuilder();
            // COALESCE turns NULL punch times, such as those LancarEventosPeriodo writes, into
            // midnight, so they map to a zero TimeSpan.
            b.Append("SELECT CodFuncionario,Nome,Data, Horas, MtvFalta, JustFalta, Obs, Conf, Jornada,COALESCE(Entrada,'00:00:00') as Entrada,COALESCE(SaidaAlm,'00:00:00') as SaidaAlm,COALESCE(RetAlm,'00:00:00') as RetAlm,COALESCE(Saida,'00:00:00') as Saida,CodEmpresa FROM( ");
            b.Append("select Funcionario.CodFuncionario, Funcionario.Nome,Data, datediff(minute, entrada, saidaalm) + datediff(minute, retalm, saida) as Horas, MtvFalta, JustFalta, controleponto.Obs, Conf, ");
            b.Append("datediff(minute, HoraEnt, HoraSai) - (Intervalo *60) as Jornada,entrada,saidaalm,retalm,saida,Funcionario.CodEmpresa ");
            b.Append("from historico..controleponto ");
            b.Append("inner join DETNEW..Funcionario on Funcionario.CodFuncionario = controleponto.CodFuncionario ");
            b.Append(Filtros);
            b.Append(" ) as Res ");
            b.Append(" Order by Data,Nome ");


            var cmd = AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = b.ToString();
            return new DbHelper().GetListaObjetos<ControlePonto>(cmd);
        }

        /// <summary>
        /// Loads the row for one employee and day, using the same projection as BuscarDia. Data is
        /// cast to date before comparing, so a time-of-day part in the stored value still matches.
        /// </summary>
        public static ControlePonto Buscar(Int64 CodFuncionario, DateTime Data)
        {
            StringBuilder b = new StringBuilder();
            b.Append("SET DATEFORMAT DMY;SELECT CodFuncionario,Nome,Data, Horas, MtvFalta, JustFalta, Obs, Conf, Jornada,COALESCE(Entrada,'00:00:00') as Entrada,COALESCE(SaidaAlm,'00:00:00') as SaidaAlm,COALESCE(RetAlm,'00:00:00') as RetAlm,COALESCE(Saida,'00:00:00') as Saida,CodEmpresa FROM( ");
            b.Append("select Funcionario.CodFuncionario, Funcionario.Nome,Data, datediff(minute, entrada, saidaalm) + datediff(minute, retalm, saida) as Horas, MtvFalta, JustFalta, controleponto.Obs, Conf, ");
            b.Append("datediff(minute, HoraEnt, HoraSai) - (Intervalo * 60) as Jornada,entrada,saidaalm,retalm,saida,Funcionario.CodEmpresa ");
            b.Append("from historico..controleponto ");
            b.Append("inner join DETNEW..Funcionario on Funcionario.CodFuncionario = controleponto.CodFuncionario ");
            b.Append(" WHere Funcionario.CodFuncionario =" + CodFuncionario.ToString() + " ");
            b.Append(" AND cast(Data as date) ='" + Data.ToString("dd/MM/yyyy") + "' ");
            b.Append(" ) as Res ");
            b.Append(" Order by Nome ");

            var cmd = AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = b.ToString();
            return AcessoDados.Gerenciador.Find<ControlePonto>(cmd);
        }

        /// <summary>
        /// Builds warnings for the calendar month containing Data. Each entry carries only
        /// CodFuncionario, Nome and the message in Obs. TipoCad 0 filters by company; any other
        /// value filters by Funcionario.Local.
        /// </summary>
        public static List<ControlePonto> BuscarAlertas(DateTime Data,int CodEmpresa,Int64 CodFuncionario, int TipoCad)
        {
            // These are the first and last day of the month. For a Data on day 15 of a 30-day
            // month, the range runs from day 1 to DataIni.AddMonths(1).AddDays(-1), which is day
            // 30.
            DateTime DataIni = new DateTime(Data.Year, Data.Month, 1);
            List<ControlePonto> lst = new List<ControlePonto>();
            StringBuilder b = new StringBuilder();
            Int32 DiasTrab = 0, DiasFalta = 0, DiasFolga = 0, DiasSemPonto = 0, HorasExtras = 0;
            string Obs = "";

            b.Append("SET DATEFORMAT DMY;SELECT CodFuncionario,Nome,SUM(Trabalhou) as DiasTrab,SUM(Faltou) as DiasFalta,SUM(Folga) as DiasFolga,Sum(SemPonto) as SemPonto, ");
            b.Append("SUM(Horas - Jornada) as Extras ");
            b.Append("FROM( ");
            b.Append("select funcionario.CodFuncionario, nome, case when coalesce(entrada, '00:00:00.0') <> '00:00:00.0' then 1 else 0 end as Trabalhou, ");
            b.Append("case when MtvFalta > 1 THEN 1 ELSE 0 END as Faltou, ");
            b.Append("case when MtvFalta = 1 THEN 1 ELSE 0 END as Folga, ");
            b.Append("case when coalesce(entrada,'00:00:00.0')='00:00:00.0' and COALESCE(MtvFalta,0) =0 then 1 else 0 end as SemPonto,");
            // Horas counts scheduled minutes on reason days other than 3 and 4, actual minutes
            // when MtvFalta is 0, and 0 otherwise.
            b.Append("(CASE WHEN MtvFalta > 0 AND MtvFalta not in(3, 4) THEN datediff(minute, HoraEnt, HoraSai) - (Intervalo * 60) WHEN MtvFalta = 0 THEN COALESCE(datediff(minute, entrada, saidaalm) + datediff(minute, retalm, saida), 0) ELSE 0 END) as Horas, ");
            b.Append("datediff(minute, HoraEnt, HoraSai) - (Intervalo * 60) as Jornada ");
            b.Append("  from historico..controleponto ");
            b.Append("  inner join detnew..funcionario on funcionario.codfuncionario = controleponto.codfuncionario ");
            b.Append("  where cast(Data as date) between '" + DataIni.ToString("dd/MM/yyyy") + "' and '" + DataIni.AddMonths(1).AddDays(-1).ToString("dd/MM/yyyy") + "' ");
            if(TipoCad == 0)
                {b.Append(" AND funcionario.CodEmpresa = " + CodEmpresa.ToString() + " "); }
            else
            { b.Append(" AND funcionario.Local = " + CodEmpresa.ToString() + " ");}
            b.Append("  ) as Res ");
            b.Append("  group by CodFuncionario,Nome ");
            b.Append("order by codfuncionario");
            var cmd = AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = b.ToString();
            using (var dr = AcessoDados.DAL.GetDataReader(cmd))
            {
            while (dr.Read())
            {
                DiasTrab = Convert.ToInt32(dr.GetValue(2));
                DiasFalta= Convert.ToInt32(dr.GetValue(3));
                DiasFolga = Convert.ToInt32(dr.GetValue(4));
                DiasSemPonto = Convert.ToInt32(dr.GetValue(5));
                HorasExtras = Convert.ToInt32(dr.GetValue(6));
                Obs = "";

                // This is integer division. With 20 days worked, 20/7 = 2, so the warning appears
                // when fewer than 2 days off or absences were recorded. Fewer than 7 days worked
                // can never trigger it.
                if(DiasTrab/7 > (DiasFolga + DiasFalta) )
                { Obs = "Não teve folgas/faltas o suficiente no periodo!";}
                // This check runs second, so when both rules hold the missing-punch message
                // replaces the day-off message and only one warning is added.
                if(DiasSemPonto > 0)
                { Obs = "Não bateu ponto em " + DiasSemPonto.ToString() + " dias";}

                if(!string.IsNullOrEmpty(Obs))
                {
                    lst.Add(new ControlePonto()
                    {CodFuncionario = Convert.ToInt64(dr.GetValue(0)),Nome = Convert.ToString(dr.GetValue(1)),Obs = Obs});
                }

            }

            }
            b.Clear();

            // The second pass reads the same month row by row, ordered by employee and date, to
            // find runs of worked days.
            b.Append("SET DATEFORMAT DMY;select funcionario.CodFuncionario, nome, case when coalesce(entrada, '00:00:00.0') <> '00:00:00.0' then 1 else 0 end as Trabalhou, ");
            b.Append("case when MtvFalta > 1 THEN 1 ELSE 0 END as Faltou, ");
            b.Append("case when MtvFalta = 1 THEN 1 ELSE 0 END as Folga, ");
            b.Append("case when coalesce(entrada,'00:00:00.0')='00:00:00.0' and COALESCE(MtvFalta,0) =0 then 1 else 0 end as SemPonto,");
            b.Append("(CASE WHEN MtvFalta > 0 AND MtvFalta not in(3, 4) THEN datediff(minute, HoraEnt, HoraSai) - (Intervalo * 60) WHEN MtvFalta = 0 THEN COALESCE(datediff(minute, entrada, saidaalm) + datediff(minute, retalm, saida), 0) ELSE 0 END) as Horas, ");
            b.Append("datediff(minute, HoraEnt, HoraSai) - (Intervalo * 60) as Jornada ");
            b.Append("  from historico..controleponto ");
            b.Append("  inner join detnew..funcionario on funcionario.codfuncionario = controleponto.codfuncionario ");
            b.Append("  where cast(Data as date) between '" + DataIni.ToString("dd/MM/yyyy") + "' and '" + DataIni.AddMonths(1).AddDays(-1).ToString("dd/MM/yyyy") + "' ");
            if (TipoCad == 0)
            {b.Append(" AND funcionario.CodEmpresa = " + CodEmpresa.ToString() + " ");}
            else
            {b.Append(" AND funcionario.Local = " + CodEmpresa.ToString() + " ");}
            b.Append("Order by CodFuncionario,Data");
            cmd = AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = b.ToString();
            int cont = 0, trab = 0;
            Int64 codFunc = 0;
            using (var dr = AcessoDados.DAL.GetDataReader(cmd))
            {
            while (dr.Read())
            {
                // cont drops to 0 on each employee's first row and whenever Trabalhou flips, then
                // grows by one per row. A run of worked rows reaches 7 on its eighth row, which
                // adds a single warning for that run. Runs are counted over rows in date order,
                // regardless of gaps between the dates.
                cont++;
                if (codFunc != Convert.ToInt64(dr.GetValue(0)))
                {
                    codFunc = Convert.ToInt64(dr.GetValue(0));
                    cont = 0;
                }
                if (trab != Convert.ToInt32(dr.GetValue(2)))
                { trab = Convert.ToInt32(dr.GetValue(2)); cont = 0; }


                if (cont == 7 && trab == 1)
                { lst.Add(new ControlePonto()
                    { CodFuncionario = codFunc,Nome = Convert.ToString(dr.GetValue(1)),Obs = "Trabalhou mais de 7 dias consecutivos"});
                }

            }
            
            }
            return lst;
        }
        /// <summary>
        /// Records one punch at DataAtual's time and stores CodLocal as Local. If the day has no
        /// row, it creates one with Entrada set. Otherwise it fills the first of Entrada, SaidaAlm,
        /// RetAlm and Saida that is still zero. Example: with Entrada 08:00 and SaidaAlm 12:00
        /// stored, a call at 13:05 sets RetAlm to 13:05.
        /// </summary>
        public static void LancarHorario(Int64 CodFuncionario, DateTime DataAtual, int CodLocal)
        {
            string query = "";
            ControlePonto m = Buscar(CodFuncionario, DataAtual);
            if (m == null)
            {
                query = " INSERT INTO Historico..controleponto(CodFuncionario,Data,Entrada,Local,SaidaAlm,RetAlm,Saida) VALUES(" + CodFuncionario.ToString()
                    + ",'" + DataAtual.ToString("dd/MM/yyyy") + "','" + DataAtual.ToString("HH:mm") + "'," + CodLocal.ToString() + ",'00:00:00','00:00:00','00:00:00');";
            }
            else if (m.CodFuncionario == 0)
            {
                query = " INSERT INTO Historico..controleponto(CodFuncionario,Data,Entrada,Local,SaidaAlm,RetAlm,Saida) VALUES(" + CodFuncionario.ToString()
                    + ",'" + DataAtual.ToString("dd/MM/yyyy") + "','" + DataAtual.ToString("HH:mm") + "'," + CodLocal.ToString() + ",'00:00:00','00:00:00','00:00:00');";
            }
            else if (m.Entrada.ToString() == "00:00:00")
            { query = " UPDATE Historico..ControlePonto set Entrada ='" + DataAtual.ToString("HH:mm") + "',Local =" + CodLocal.ToString() + " WHERE CodFuncionario =" + CodFuncionario.ToString() + " AND Data ='" + DataAtual.ToString("dd/MM/yyyy") + "' "; }
            else if (m.SaidaAlm.ToString() == "00:00:00")
            { query = " UPDATE Historico..ControlePonto set SaidaAlm ='" + DataAtual.ToString("HH:mm") + "',Local =" + CodLocal.ToString() + " WHERE CodFuncionario =" + CodFuncionario.ToString() + " AND Data ='" + DataAtual.ToString("dd/MM/yyyy") + "' "; }
            else if (m.RetAlm.ToString() == "00:00:00")
            { query = " UPDATE Historico..ControlePonto set RetAlm ='" + DataAtual.ToString("HH:mm") + "',Local =" + CodLocal.ToString() + " WHERE CodFuncionario =" + CodFuncionario.ToString() + " AND Data ='" + DataAtual.ToString("dd/MM/yyyy") + "' "; }
            else if (m.Saida.ToString() == "00:00:00")
            { query = " UPDATE Historico..ControlePonto set Saida ='" + DataAtual.ToString("HH:mm") + "',Local =" + CodLocal.ToString() + " WHERE CodFuncionario =" + CodFuncionario.ToString() + " AND Data ='" + DataAtual.ToString("dd/MM/yyyy") + "' "; }

            // When all four times are already set, query stays empty and the punch is dropped
            // without an error.
            if (!string.IsNullOrEmpty(query))
            {
                DataBaseHelper dt = new DataBaseHelper();
                dt.LimparParametros();
                dt.ExecuteNonQuery("SET DATEFORMAT DMY;" + query, eTipoReplicacao.LIVRE_BANCO_LOCAL);
            }

        }
        /// <summary>
        /// Writes every editable field of Contr for its employee and day, inserting when Buscar
        /// returns null and updating otherwise. Times are written with TimeSpan.ToString().
        /// JustFalta and Obs are sent as parameters, with null becoming an empty string.
        /// </summary>
        public static void AlterarHorario(ControlePonto Contr, int CodLocal)
        {
            string query = "";
            ControlePonto m = Buscar(Contr.CodFuncionario, Contr.Data);
            if (m == null)
            {
                query = "SET DATEFORMAT DMY;INSERT INTO Historico..controleponto(CodFuncionario,Data,Entrada,SaidaAlm,RetAlm,Saida,MtvFalta,JustFalta,Obs,Conf) " +
                    " VALUES(" + Contr.CodFuncionario.ToString()
                    + ",'" + Contr.Data.ToString("dd/MM/yyyy") + "','" + Contr.Entrada.ToString() + "','" + Contr.SaidaAlm.ToString() + "'"
                    +",'" + Contr.RetAlm.ToString() + "','" + Contr.Saida.ToString() + "'," + Contr.MtvFalta.ToString() + ",@JustFalta,@Obs," + Contr.Conf.ToString() + ");";
            }
            else
            { query = "SET DATEFORMAT DMY;UPDATE Historico..ControlePonto set Entrada ='" + Contr.Entrada.ToString() + "',SaidaAlm ='" + Contr.SaidaAlm.ToString() + "',RetAlm ='" + Contr.RetAlm.ToString() + "',Saida='" + Contr.Saida.ToString()
               + "',MtvFalta =" + Contr.MtvFalta.ToString() + " ,Justfalta =@JustFalta,Obs =@Obs,Conf = " + Contr.Conf.ToString()
               + " WHERE CodFuncionario =" + Contr.CodFuncionario.ToString() + " AND Data ='" + Contr.Data.ToString("dd/MM/yyyy") + "' "; }
               
            if (!string.IsNullOrEmpty(query))
            {
                DataBaseHelper dt = new DataBaseHelper();
                dt.LimparParametros();
                dt.AddParametros("@JustFalta", Contr.JustFalta ?? "");
                dt.AddParametros("@Obs", Contr.Obs ?? "");
                // Contr.CodEmpresa must be set, because it is passed to this call.
                dt.ExecuteNonQuery(query, eTipoReplicacao.INSERT, new int[] { Contr.CodEmpresa});
            }
        }
        /// <summary>
        /// Sets Conf to the same value on every row in the list; an empty list runs nothing.
        /// </summary>
        public static void AlterarConf(List<ControlePonto> LstCtr, int Conf)
        {
            StringBuilder b = new StringBuilder();
            int i = 0;
            DataBaseHelper dr = new DataBaseHelper();
            dr.LimparParametros();
            foreach (var m in LstCtr)
            {
                b.Append("UPDATE Historico..ControlePonto set Conf =" + Conf.ToString() + " WHERE CodFuncionario =" + m.CodFuncionario.ToString() + " AND Data ='" + m.Data.ToString("dd/MM/yyyy") + "'; ");
                i++;
                // With the threshold at 1, each UPDATE runs on its own right after it is appended,
                // using that row's CodEmpresa. The buffer is then cleared, so statements never
                // accumulate.
                if (i == 1)
                {
                    dr.ExecuteNonQuery("SET DATEFORMAT DMY;" + b.ToString(), eTipoReplicacao.INSERT, new int[] { m.CodEmpresa });
                    i = 0;b.Remove(0, b.Length);
                }
            }
            if (b.Length > 0)
            {
                dr.ExecuteNonQuery("SET DATEFORMAT DMY;" + b.ToString(), eTipoReplicacao.LIVRE_BANCO_LOCAL);
                b.Remove(0, b.Length);
            }
        }

        /// <summary>
        /// Lança em um periodo baseado na data do periodo para o funcionario
        /// </summary>
        public static void LancarEventosPeriodo(DateTime DataIni, int Dias, ControlePonto Contr, int CodLocal)
        {
            // Each date costs one Buscar query. Statements for all dates are gathered in m and
            // sent as a single batch, while dates that already have an entry time are collected in
            // d.
            List<DateTime> lst = Classes.Config.Function.RetornaDataIntervalo(DataIni, Dias);
            StringBuilder m = new StringBuilder();
            StringBuilder d = new StringBuilder();
            foreach (var data in lst)
            {
                ControlePonto d1 = Buscar(Contr.CodFuncionario, data);
                if (d1 == null)
                {
                    // New rows get NULL times, which BuscarDia and Buscar later read back as
                    // midnight.
                    m.Append("INSERT INTO Historico..controleponto(CodFuncionario,Data,Entrada,SaidaAlm,RetAlm,Saida,MtvFalta,JustFalta,Obs,Conf)  VALUES("
                        + Contr.CodFuncionario.ToString()
                        + ",'" + data.ToString("dd/MM/yyyy") + "',NULL,NULL,NULL,NULL," + Contr.MtvFalta.ToString()
                        + ",@JustFalta,@Obs," + Contr.Conf.ToString() + ");");
                }
                else if (d1.Entrada.ToString() == "00:00:00")
                {
                    m.Append("UPDATE Historico..ControlePonto set Entrada =NULL,SaidaAlm =NULL,RetAlm =NULL,Saida=NULL"
               + ",MtvFalta =" + Contr.MtvFalta.ToString() + " ,Justfalta =@JustFalta,Obs =@Obs,Conf = " + Contr.Conf.ToString()
               + " WHERE CodFuncionario =" + Contr.CodFuncionario.ToString() + " AND Data ='" + data.ToString("dd/MM/yyyy") + "';");
                }
                else
                {
                    d.Append(data.ToString("dd/MM/yyyy") + " ");
                }

            }
            if (!string.IsNullOrEmpty(m.ToString()))
            {
                DataBaseHelper dt = new DataBaseHelper();
                dt.LimparParametros();
                dt.AddParametros("@JustFalta", Contr.JustFalta ?? "");
                dt.AddParametros("@Obs", Contr.Obs ?? "");
                // Every statement in the batch shares one @JustFalta and one @Obs, so the same
                // text is applied to all dates.
                dt.ExecuteNonQuery("SET DATEFORMAT DMY;"+m.ToString(), eTipoReplicacao.ATUALIZAR_FILIAIS);
            }

            if (d.Length > 0)
            {
                string x = "As seguintes datas ja tinham lançamento e por esse motivo nao puderam ser alteradas : " + d.ToString() + " Realizar alteração manual nessas datas!";
                // Dates skipped because they already had an entry time are listed in a Windows
                // Forms message box, so this method expects to run where a UI can be shown.
                System.Windows.Forms.MessageBox.Show(x);
            }
        }
    }
}
