/*
 * Holds one row of the Convenio table together with its linked Pessoa record, and wraps the SQL
 * that saves, loads, deletes and lists these rows. Saving writes the Pessoa first, so that its
 * code can be copied into CodPessoa, then writes the Convenio row, and finally calls Atualizar to
 * recompute the Compras totals of the agreement's Conveniados rows. GetDataProximoFechamento
 * supplies the cutoff date for Atualizar and GetProxFatura, so the totals they produce depend on
 * the current date and the stored closing days. The listing methods hand back open IDataReader
 * objects for the caller to close, while the lookup methods return Convenio instances with BPessoa
 * filled in.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Diagnostics.CodeAnalysis;
using System.Data;
using System.Data.Common;
using DalviZa.Db;

namespace EvveTia.Classes.Convenio
{
    [DataBaseAttribute(NOME = "DETNEW..")]
    public class Convenio
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodConvenio { get; set; }
        public int CodPessoa { get; set; }
        /// <summary>
        /// Holds one day or two days separated by '|'. Listar shows the first of them, and
        /// GetDataProximoVencimento picks the next one ahead of today.
        /// </summary>
        public string Vencimento { get; set; }
        public double LimiteGeral { get; set; }
        public string Status { get; set; }
        public string Motivo { get; set; }
        public string Contato { get; set; }
        /// <summary>
        /// GetDataProximoFechamento reads this column as text and splits it on '|', in the same way
        /// as Vencimento.
        /// </summary>
        public int Fechamento { get; set; }
        public float TaxaJuros { get; set; }
        public int CodEmpresaCad { get; set; }
        public int Crediario { get; set; }
        public int JurosApos { get; set; }
        /// <summary>
        /// Flagged with NAO_MAPEADA. It is loaded separately through Pessoa.Buscar, and Gravar
        /// saves it as its own record before saving the Convenio.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public EvveTia.Classes.Geral.Pessoa BPessoa { get; set; }
        public Convenio()
        {
            // Creating the Pessoa here means BPessoa is never null on a new instance, so Gravar
            // can assign BPessoa.CodPessoa without a check.
            BPessoa = new Classes.Geral.Pessoa();
        }

        public static int SenhaDia()
        {
            int Senha = 0;
            // Only the first digit of the minute counts, so minutes 5 and 50 both add 5. Example:
            // day 15, month 3, hour 10 and minute 42 give 15+3+10+4 = 32, which is then multiplied
            // by the year integer-divided by 15.
            Senha = (DateTime.Now.Day + DateTime.Now.Month + DateTime.Now.Hour + Convert.ToInt32(DateTime.Now.Minute.ToString().Substring(0, 1))) * (DateTime.Now.Year / DateTime.Now.Day);
            return Senha;

        }
        public void Gravar(Convenio emp)
        {
            DbHelper db = new DbHelper();
            // A CodPessoa of 0 marks a new person. In that case a fresh code is taken from
            // Conveniados.ProxCodigo and copied into BPessoa before the insert, so both records
            // carry the same key.
            if (emp.CodPessoa == 0)
            {
                emp.CodPessoa = Conveniados.ProxCodigo();
                emp.BPessoa.CodPessoa = emp.CodPessoa;
                db.ExecuteNonQueryObjeto(emp.BPessoa, eTipoPersistencia.Inserir, eTipoReplicacao.Unica);
            }
            else
            {
                db.ExecuteNonQueryObjeto(emp.BPessoa, eTipoPersistencia.Atualizar, eTipoReplicacao.Unica);
                db.ExecuteNonQueryObjeto(emp.BPessoa, eTipoPersistencia.Inserir, eTipoReplicacao.Unica);
            }
            if (emp.CodConvenio > 0)
            {
                db.ExecuteNonQueryObjeto(emp, eTipoPersistencia.Atualizar, eTipoReplicacao.Unica);
                db.ExecuteNonQueryObjeto(emp, eTipoPersistencia.Inserir, eTipoReplicacao.Unica);
            }
            else
            {
                // The new key is the current maximum CodConvenio plus one. For example, with 41 as
                // the highest code the new row gets 42.
                emp.CodConvenio = (Convert.ToInt32(EvveTia.Classes.AcessoDados.Gerenciador.MaxValue(new Convenio(), "CodConvenio")) + 1);               
                db.ExecuteNonQueryObjeto(emp, eTipoPersistencia.Inserir, eTipoReplicacao.Unica);
            }
            // Runs last so that the Conveniados totals are recomputed against the row just
            // written.
            Atualizar(emp.CodConvenio.ToString());
        }

        public static void Atualizar(string Convenio)
        {
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            // For every Conveniados row of this agreement, Compras becomes the sum of that
            // member's status 'A' purchases dated up to the next closing day. The LEFT JOIN
            // together with COALESCE sets members who have no purchases to 0. SET Dateformat dmy
            // makes the dd/MM/yyyy literal read as day-month-year.
            db.ExecuteNonQuery("SET Dateformat dmy; Update DETNEW..Conveniados set Compras = COALESCE(Total,0)  from Conveniados  LEFT JOIN( select CodPessoa,SUM(Valor) as Total  from Historico..ComprasConvenio   where Status ='A'  ANd Data <= '" + GetDataProximoFechamento(Convert.ToInt32(Convenio)).ToString("dd/MM/yyyy") + "' group by CodPessoa  )as Totais  ON Totais.CodPessoa = Conveniados.CodPessoa  Where CodConvenio =" + Convenio, eTipoReplicacao.Unica);
        }
        public void Excluir(int Codconv)
        {
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            // The value passed in is matched against the CodPessoa column, not against
            // CodConvenio.
            db.ExecuteNonQuery("DELETE FROM DETNEW..Convenio where CodPessoa =" + Codconv.ToString(), eTipoReplicacao.Unica);
        }

        public void ExcluirConveniados(int Codconv)
        {
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            db.ExecuteNonQuery("DELETE FROM DETNEW..Conveniados where CodConvenio =" + Codconv.ToString(), eTipoReplicacao.Unica);
        }

        public Convenio BuscarTodos()
        {
            StringBuilder sql = new StringBuilder("SELECT CodConvenio,CodPessoa,LimiteGeral,Vencimento,Status,Motivo,Fechamento,TaxaJuros,COALESCE(CodEmpresaCad,0) as CodEmpresaCad,COALESCE(Crediario,0) as Crediario,COALESCE(JurosApos,0) as JurosApos FROM DETNEW..Convenio");
            StringBuilder where = new StringBuilder("CodConvenio ");
            
            // No where clause or filter values are passed, so the whole table is queried and a
            // single Convenio, or null, comes back.
            Convenio filtro = AcessoDados.Gerenciador.Find<Convenio>(sql, null, null);
            if (filtro == null) return null;
            filtro.BPessoa = EvveTia.Classes.Geral.Pessoa.Buscar(filtro.CodPessoa);
            return filtro;

        }

       public Convenio Buscar(int codigo)
        {
            StringBuilder sql = new StringBuilder("SELECT CodConvenio,CodPessoa,LimiteGeral,Vencimento,Status,Motivo,Fechamento,TaxaJuros,COALESCE(CodEmpresaCad,0) as CodEmpresaCad,COALESCE(Crediario,0) as Crediario,COALESCE(JurosApos,0) as JurosApos FROM DETNEW..Convenio");
            StringBuilder where = new StringBuilder("CodConvenio");
            List<object> filtros = new List<object> { codigo};


            // A codigo of 0 runs the query without a filter. Any other value filters on
            // CodConvenio.
            Convenio filtro = codigo == 0 ? AcessoDados.Gerenciador.Find<Convenio>(sql, null, null) : AcessoDados.Gerenciador.Find<Convenio>(sql, where, filtros);
            if (filtro == null) return null;
            filtro.BPessoa = EvveTia.Classes.Geral.Pessoa.Buscar(filtro.CodPessoa);
            return filtro;
        }

        public Convenio BuscarPessoa(long Codigo)
        {
            StringBuilder sql = new StringBuilder("SELECT CodConvenio,CodPessoa,LimiteGeral,Vencimento,Status,Motivo,Fechamento,TaxaJuros,COALESCE(CodEmpresaCad,0) as CodEmpresaCad,COALESCE(Crediario,0) as Crediario,COALESCE(JurosApos,0) as JurosApos FROM DETNEW..Convenio");
            StringBuilder where = new StringBuilder("CodPessoa ");
            List<object> filtros = new List<object> { Codigo};
      
            var filtro = AcessoDados.Gerenciador.Find<Convenio>(sql, where, filtros);
            // Returns an empty Convenio instead of null, so callers get CodConvenio 0 and a blank
            // BPessoa when no agreement belongs to the person.
            if (filtro == null) return new Convenio();
            filtro.BPessoa = EvveTia.Classes.Geral.Pessoa.Buscar(filtro.CodPessoa);
            return filtro;
        }

        public int BuscarCodigo(string CNPJ)
        {
            // The document text goes through Convert.ToInt64, so leading zeros are dropped ("0123"
            // is matched as "123"), and text with dots or slashes throws FormatException. A null
            // scalar becomes 0 through Convert.ToInt32.
            return Convert.ToInt32(AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("Select COALESCE(CodConvenio,0) from DETNEW..Convenio INNER JOIN DETNEW..Pessoa ON Pessoa.CodPessoa = Convenio.CodPessoa where Pessoa.CPF ='" + Convert.ToInt64(CNPJ).ToString() + "'")));
        }

        public IDataReader Listar()
        {
            // The column aliased LimiteGeral carries TaxaJuros, coalesced to 0. Vencimento is
            // rebuilt as the first stored day followed by the current month and year. For example,
            // "10|25" in March becomes "10/03/" plus the year: SUBSTRING from 0 up to the '|'
            // position keeps "10", and single-digit months get a leading '0'.
            IDataReader dr = AcessoDados.DAL.GetDataReader(AcessoDados.CommandSql.Select("Select Convenio.CodConvenio,Pessoa.Nome as RazaoSocial,Pessoa.CPF as CNPJ,Pessoa.Endereco ,Cidades.Nome as Cidade,Pessoa.UF,Pessoa.TelFixo,Convenio.Contato,COALESCE(Convenio.TaxaJuros,0) as LimiteGeral ,(case when Vencimento LIKE'%|%' THEN SUBSTRING(Vencimento,0,CHARINDEX('|',Vencimento,0)) ELSE Vencimento end)+'/' + case WHEN len( month(getdate())) >1 THEN '' ELSE '0' END + cast(   month(getdate())  as varchar) +'/'+ cast( year(getdate()) as varchar) as Vencimento ,Convenio.Status,Motivo from Convenio INNER JOIN Pessoa ON Pessoa.CodPessoa = Convenio.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade order by Pessoa.Nome"));
            return dr;
        }

        public IDataReader Listar(string DiaFechamento, DateTime DataFechamento)
        {
            // Convenios with a null Fechamento are treated as closing on day 1. TotFatura sums the
            // status 'A' purchases of all the agreement's members through 23:59:59 of
            // DataFechamento. DiaFechamento is parsed to int first, so "05" matches 5, and
            // non-numeric text throws.
            return AcessoDados.DAL.GetDataReader(AcessoDados.CommandSql.Select("SET DATEFORMAT DMY;Select Convenio.CodConvenio,Pessoa.Nome as RazaoSocial,COALESCE(Convenio.TaxaJuros,0) as TaxaJuros ,Convenio.Status,(Select coalesce(sum(valor),0)as Valor from Historico..comprasConvenio where CodPessoa in(select CodPessoa from DETNEW..Conveniados where Conveniados.CodConvenio=Convenio.CodConvenio) and status='A' and data<='" + DataFechamento.ToString("dd/MM/yyyy") + " 23:59:59' ) as TotFatura from DETNEW..Convenio INNER JOIN DETNEW..Pessoa ON Pessoa.CodPessoa = Convenio.CodPessoa WHERE COALESCE(Convenio.Fechamento,1) = " + Convert.ToInt32(DiaFechamento).ToString() + " order by Pessoa.Nome"));
        }

        public IDataReader BuscarFechamentos()
        {
            // Returns each distinct closing day once, with null read as 1, in ascending order.
            // These are the values Listar(string, DateTime) filters on.
            return AcessoDados.DAL.GetDataReader((AcessoDados.CommandSql.Select("select distinct COALESCE(Fechamento,1) as Fechamento from detnew..convenio order by  COALESCE(Fechamento,1)")));
        }

        public IDataReader Listar(int CodEmpresa)
        {
            return AcessoDados.DAL.GetDataReader(AcessoDados.CommandSql.Select("Select Convenio.CodConvenio,Pessoa.Nome as RazaoSocial,Pessoa.CPF as CNPJ,Pessoa.Endereco ,Cidades.Nome as Cidade,Pessoa.UF,Pessoa.TelFixo,Convenio.Contato,Convenio.LimiteGeral ,Vencimento ,Convenio.Status,Motivo from Convenio INNER JOIN Pessoa ON Pessoa.CodPessoa = Convenio.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade WHERE CodConvenio=" + CodEmpresa.ToString() + " order by Pessoa.Nome"));
        }

        public IDataReader BuscarImagem()
        {                 
            // Returns the stored image under the key W_LOGOEMPRESA, aliased as Logo.
            return AcessoDados.DAL.GetDataReader(AcessoDados.CommandSql.Select("SELECT Imagem as Logo FROM SoldarenNEW..ConfigIMG WHERE Chave ='W_LOGOEMPRESA'"));
        }
        public EvveTia.Classes.Geral.SaldoConvenio GetSaldo(int CodEmp)
        {
            EvveTia.Classes.Geral.SaldoConvenio saldoConvenio = new EvveTia.Classes.Geral.SaldoConvenio();
            // An aggregate query without GROUP BY always yields one row, and COALESCE turns an
            // agreement with no members into 0 and 0. This is why Read is called once without
            // checking its result. The compras values summed here are the ones Atualizar
            // maintains.
            IDataReader dr = AcessoDados.DAL.GetDataReader(AcessoDados.CommandSql.Select("Select COALESCE(sum(credito),0)as limite,COALESCE(sum(compras),0)as compras from Conveniados where CodConvenio=" + CodEmp.ToString()));
            dr.Read();
            saldoConvenio.Limite = Convert.ToDouble(dr.GetValue(0));
            saldoConvenio.Compras = Convert.ToDouble(dr.GetValue(1)); ;
            dr.Close();

            return saldoConvenio;
        }

        /// <summary>
        /// Picks the next closing day from Convenio.Fechamento, which holds one day or two days
        /// split by '|'. Example: "10|25" on the 12th gives the 25th of this month; on the 26th
        /// neither day is ahead, so the 10th of next month is returned.
        /// </summary>
        public static DateTime GetDataProximoFechamento(int Empresa)
        {
            // tratamento para vencimentos
            int iDia = DateTime.Now.Day;
            int iMes = DateTime.Now.Month;
            int iAno = DateTime.Now.Year;

            try
            {
                int[] iFechamentos = new int[2];
                // Code 0 returns the current moment including its time of day, unlike the computed
                // paths, which return midnight.
                if (Empresa == 0)
                    return DateTime.Now;
                string[] sFechamentos;
                sFechamentos = (Convert.ToString(AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("Select Fechamento From Convenio Where CodConvenio = " + Empresa.ToString()))).Split('|'));
                try
                {
                    iFechamentos[0] = Convert.ToInt32(sFechamentos[0]);
                }
                catch
                {
                    // An empty or non-numeric first day falls back to day 1.
                    iFechamentos[0] = 1;
                }

                iFechamentos[1] = iFechamentos[0];
                if (sFechamentos.Length > 1)
                {
                    // A non-numeric second day throws here, before iDia, iMes or iAno have
                    // changed, so the outer catch returns today's date.
                    iFechamentos[1] = Convert.ToInt32(sFechamentos[1]);
                }
                int iUltimoDia;
                // Swapping puts the earlier day first, so "25|10" behaves exactly like "10|25".
                if (iFechamentos[0] > iFechamentos[1])
                {
                    int iaux = iFechamentos[0];
                    iFechamentos[0] = iFechamentos[1];
                    iFechamentos[1] = iaux;
                }
                // The comparisons are strict, so on the closing day itself the date moves forward.
                // With "10|25" on the 25th, neither day is ahead and the 10th of next month is
                // chosen.
                if (iFechamentos[0] > iDia)
                {
                    iDia = iFechamentos[0];
                }
                else if (iFechamentos[1] > iDia)
                {
                    iDia = iFechamentos[1];
                }
                else
                {
                    iDia = iFechamentos[0];
                    // December rolls over into January of the next year.
                    if (iMes == 12)
                    {
                        iAno = iAno + 1;
                        iMes = 1;
                    }
                    else
                    {
                        iMes = iMes + 1;
                    }
                }
                // A stored day of 0 becomes day 1.
                if (iDia == 0) iDia = 1;
                iUltimoDia = DateTime.DaysInMonth(iAno, iMes);
                // Days beyond the end of the target month are clamped. For example, 31 becomes 30
                // in a 30-day month, and 28 or 29 in February.
                if (iUltimoDia < iDia)
                {
                    iDia = iUltimoDia;
                }

                DateTime dFechamentos = new DateTime(iAno, iMes, iDia);
                return dFechamentos;
            }
            catch
            {
                // Any failure, including a failed query, returns the day, month and year reached
                // so far, usually today's date at midnight.
                DateTime dFechamentos = new DateTime(iAno, iMes, iDia);
                return dFechamentos;
            }

        }

        /// <summary>
        /// Runs the same day-picking rules as GetDataProximoFechamento, but over the Vencimento
        /// column. For example, "5|20" on the 12th gives the 20th of this month.
        /// </summary>
        public static DateTime GetDataProximoVencimento(int Empresa)
        {
            // tratamento para vencimentos
            int iDia = DateTime.Now.Day;
            int iMes = DateTime.Now.Month;
            int iAno = DateTime.Now.Year;
            try
            {
                int[] iFechamentos = new int[2];
                if (Empresa == 0)
                    return DateTime.Now;
                string[] sFechamentos;
                sFechamentos = (Convert.ToString(AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("Select Vencimento From Convenio Where CodConvenio = " + Empresa.ToString()))).Split('|'));
                try
                {
                    iFechamentos[0] = Convert.ToInt32(sFechamentos[0]);
                }
                catch
                {
                    iFechamentos[0] = 1;
                }

                iFechamentos[1] = iFechamentos[0];
                if (sFechamentos.Length > 1)
                {
                    iFechamentos[1] = Convert.ToInt32(sFechamentos[1]);
                }
                int iUltimoDia;
                if (iFechamentos[0] > iFechamentos[1])
                {
                    int iaux = iFechamentos[0];
                    iFechamentos[0] = iFechamentos[1];
                    iFechamentos[1] = iaux;
                }
                if (iFechamentos[0] > iDia)
                {
                    iDia = iFechamentos[0];
                }
                else if (iFechamentos[1] > iDia)
                {
                    iDia = iFechamentos[1];
                }
                else
                {
                    iDia = iFechamentos[0];
                    if (iMes == 12)
                    {
                        iAno = iAno + 1;
                        iMes = 1;
                    }
                    else
                    {
                        iMes = iMes + 1;
                    }
                }
                if (iDia == 0) iDia = 1;
                iUltimoDia = DateTime.DaysInMonth(iAno, iMes);
                if (iUltimoDia < iDia)
                {
                    iDia = iUltimoDia;
                }

                DateTime dFechamentos = new DateTime(iAno, iMes, iDia);
                return dFechamentos;
            }
            catch
            {
                DateTime dFechamentos = new DateTime(iAno, iMes, iDia);
                return dFechamentos;
            }

        }

        public double GetProxFatura(int CodConvenio)
        {
            // Adds up status 'A' purchases of every member of the agreement through 23:59:59 of
            // the next closing day, so the result changes as GetDataProximoFechamento moves
            // forward. No purchases yields 0 through COALESCE.
            return Convert.ToDouble(AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("Set DateFormat dmy;Select coalesce(sum(valor),0)as Valor from Historico..comprasConvenio where CodPessoa in(select CodPessoa from Conveniados where CodConvenio='" + CodConvenio.ToString() + "') and data<='" + GetDataProximoFechamento(CodConvenio).ToString("dd/MM/yyyy 23:59:59") + "' and status='A'")));
        }

        public int GetTotFuncionario(int CodConvenio)
        {
            // Counts each member once, however many Conveniados rows share the same CodPessoa.
            // COUNT returns 0 rather than null when the agreement has no members.
            return Convert.ToInt32(AcessoDados.DAL.ExecuteScalar(AcessoDados.CommandSql.Select("Set DateFormat dmy;Select COALESCE(COUNT(distinct codPessoa),0) from Conveniados where CodConvenio=" + CodConvenio.ToString())));
        }
    }
}
