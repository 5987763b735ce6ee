/*
 * Stores and reads members of the Conveniados table, each with a Pessoa record that is saved
 * alongside it, plus their dependents in ConveniadoDependentes. Gravar uses ProxCodigo to give a
 * new member a code when CodPessoa is zero, then inserts the Pessoa and Conveniados rows. For an
 * existing code it deletes and reinserts both rows instead. The listing methods join Conveniados
 * with Pessoa, and sometimes Cidades, and return tables, readers or mapped objects. Most writes
 * pass eTipoReplicacao so the change is replicated. ConveniadoDependentes rows are keyed by the
 * pair of dependent id and member id, with static insert, edit, delete, next-id and list helpers.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa;
using DalviZa.Db;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace EvveTia.Classes.Convenio
{
    /// <summary>
    /// CodPessoa is the only primary key here; Saldo and BPessoa carry NAO_MAPEADA, so they are
    /// flagged apart from the stored columns, and BPessoa is filled by hand in Buscar.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class Conveniados
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPessoa { get; set; }
        public int CodConvenio { get; set; }
        public float Credito { get; set; }
        public float Compras { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public float Saldo { get; set; }
        public string Matricula { get; set; }
        public string Status { get; set; }
        public string MtvBloqueio { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public Pessoa BPessoa { get; set; }

        /// <summary>
        /// BPessoa starts as an empty Pessoa, so Gravar can assign BPessoa.CodPessoa without first
        /// checking for null.
        /// </summary>
        public Conveniados()
        {
            BPessoa = new Pessoa();
        }

        /// <summary>
        /// Takes the next code from the shared counter C_FaixaConv and adds this store's number as
        /// two extra digits. The counter is advanced before the code is returned, so each call uses
        /// up one value even if the caller later fails.
        /// </summary>
        public static int ProxCodigo()
        {
            int iC_FaixaConv;
            try
            {
                // The "0" prefix makes an empty setting parse as 0 instead of failing. A value
                // that cannot be parsed is caught and also becomes 0, so both cases end in the
                // exception below.
                iC_FaixaConv = Convert.ToInt32("0" + Gerenciador.BuscaConfigGeralSERV("C_FaixaConv"));
            }
            catch
            {
                iC_FaixaConv = 0;
            }
            if (iC_FaixaConv == 0)
                throw new Exception("Não foi possível encontrar uma faixa para cadastro, servidor de integração deve estar offline.");

            iC_FaixaConv++;
            // The incremented counter is written to the server setting first and then to the local
            // one, so both hold the value that was just used.
            Gerenciador.GravarConfigGeralSERV("C_FaixaConv", iC_FaixaConv.ToString());
            DataBaseExtensoes.GravarConfigGeral("C_FaixaConv", iC_FaixaConv.ToString());
            var sCodigo = iC_FaixaConv.ToString();

            var iLojas = Classes.Geral.Geral.NumeroLoja;
            // Example: the counter reads 41 and the store number is 3, so the counter becomes 42
            // and the code is "42" + "03" = 4203. A very large counter makes this conversion
            // overflow Int32 and throw.
            return Convert.ToInt32(sCodigo + iLojas.ToString().PadLeft(2, '0'));
        }

        /// <summary>
        /// Works on the con argument, not on this instance. Any exception, including one from
        /// ProxCodigo, is caught, and the method returns false without rethrowing it.
        /// </summary>
        public bool Gravar(Conveniados con)
        {
            try
            {
                DbHelper Banco = new DbHelper();
                // A positive code means an existing member: both rows are deleted and reinserted
                // instead of updated, in one replicated transaction. If a step fails, none stays
                // applied and the method returns false.
                if (con.CodPessoa > 0)
                {

                    Banco.ExecuteNonQueryListaComandos(new[] { con.GerarComando(eTipoPersistencia.EXCLUIR), con.GerarComando(eTipoPersistencia.INSERIR),
                        con.BPessoa.GerarComando(eTipoPersistencia.EXCLUIR), con.BPessoa.GerarComando(eTipoPersistencia.INSERIR) }, eTipoReplicacao.REPLICAR, null, true);
                }
                else
                {
                    // Zero asks for a new code, which is then shared by both rows. A negative code
                    // is kept as it is and copied to BPessoa before both inserts.
                    if (con.CodPessoa == 0)
                    {

                        int iCodigo = ProxCodigo();
                        con.CodPessoa = iCodigo;
                        con.BPessoa.CodPessoa = iCodigo;

                    }
                    else
                        con.BPessoa.CodPessoa = con.CodPessoa;

                    // The Pessoa row is inserted before the Conveniados row. Both inserts are
                    // replicated.
                    Banco.ExecuteNonQueryObjeto(con.BPessoa, eTipoPersistencia.INSERIR, eTipoReplicacao.REPLICAR);
                    Banco.ExecuteNonQueryObjeto(con, eTipoPersistencia.INSERIR, eTipoReplicacao.REPLICAR);
                }

                return true;

            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Removes only the Conveniados row for the code, and the matching Pessoa row stays. The
        /// code is written into the SQL text as an integer.
        /// </summary>
        public void Excluir(int Codigo)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.ExecuteNonQuery("DELETE FROM DETNEW..Conveniados Where CodPessoa = " + Codigo.ToString(), eTipoReplicacao.REPLICAR);
        }
        /// <summary>
        /// Returns null when no row matches. Otherwise it replaces the empty Pessoa from the
        /// constructor with the one loaded by Pessoa.Buscar.
        /// </summary>
        public Conveniados Buscar(long codigo)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.AddParametros("@CodPessoa", codigo);
            var con = dd.GetObjeto<Conveniados>(@"SELECT CodConvenio,CodPessoa,Matricula,Status,MtvBloqueio,Credito,Compras,Saldo  FROM Conveniados where CodPessoa = @CodPessoa");

            if (con != null)
                con.BPessoa = Pessoa.Buscar(con.CodPessoa);

            return con;
        }
        /// <summary>
        /// Returns every row with no status filter, and BPessoa is not loaded from the database
        /// here.
        /// </summary>
        public List<Conveniados> BuscarGeral()
        {
            DbHelper dd = new DbHelper();
            var comando = DbHelper.CriarComando(@"SELECT CodConvenio, CodPessoa, Matricula, Status, MtvBloqueio, Credito, Compras, Saldo  FROM Conveniados");
            return dd.GetListaObjetos<Conveniados>(comando);

        }

        /// <summary>
        /// Leaves out members whose status is 'E'. The LEFT JOIN keeps people who have no matching
        /// city, with a null city name. Callers read the city under the alias Ciddade.
        /// </summary>
        public DataTable Listar()
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            return dd.GetDataTable(@"Select Pessoa.CodPessoa,Pessoa.CodPessoa,Pessoa.Nome,Endereco,Cidades.Nome as Ciddade,Pessoa.Uf,Pessoa.CPF,Pessoa.TelFixo,Pessoa.Status,Pessoa.Observacao,Conveniados.credito,Conveniados.matricula,Conveniados.compras,Conveniados.saldo from conveniados 
                                    inner join Pessoa  on Pessoa.CodPessoa = Conveniados.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade Where Conveniados.Status <>'E' order by Pessoa.Nome");
        }

        /// <summary>
        /// The status is shown as 'Bloqueado' only for 'B', and every other value not filtered out,
        /// including 'A', shows as 'Ativo'.
        /// </summary>
        public DataTable ListarConsulta()
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            return dd.GetDataTable(@"Select Pessoa.CodPessoa as Codigo,Pessoa.Nome as Nome,Conveniados.matricula as Matricula,CASE WHEN Conveniados.Status ='B' THEN 'Bloqueado' ELSE 'Ativo' END as StatusConv from conveniados 
                                    inner join Pessoa  on Pessoa.CodPessoa = Conveniados.CodPessoa Where Conveniados.Status <>'E' order by Pessoa.Nome");
        }

        /// <summary>
        /// A codEmpresa of zero or less adds no filter and gives the same rows as the overload
        /// without arguments. A positive value limits the list to that CodConvenio.
        /// </summary>
        public DataTable ListarConsulta(int codEmpresa)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            return dd.GetDataTable(@"Select Pessoa.CodPessoa as Codigo,Pessoa.Nome as Nome,Conveniados.matricula as Matricula,
CASE WHEN Conveniados.Status ='B' THEN 'Bloqueado' ELSE 'Ativo' END as StatusConv from conveniados inner join Pessoa  
on Pessoa.CodPessoa = Conveniados.CodPessoa Where Conveniados.Status <>'E' "
                                   + (codEmpresa > 0 ? " and Conveniados.CodConvenio =" + codEmpresa.ToString() : "")
                                    + " order by Pessoa.Nome");
        }

        /// <summary>
        /// Filters by CodConvenio with no status filter, so rows with status 'E' are included. The
        /// caller owns the returned reader and must close it.
        /// </summary>
        public IDataReader Buscar(string codConvenio)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.AddParametros("@CodConvenio", codConvenio);
            return dd.GetDataReader(@"Select Pessoa.CodPessoa,Pessoa.CodPessoa,Pessoa.Nome,Endereco,Cidades.Nome as Ciddade,Pessoa.Uf,Pessoa.CPF,Pessoa.TelFixo,Pessoa.Status,Pessoa.Observacao,Conveniados.credito,Conveniados.matricula,Conveniados.compras,Conveniados.saldo 
                                    from conveniados  inner join Pessoa  on Pessoa.CodPessoa = Conveniados.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade
                                       WHERE CodConvenio = @CodConvenio Order by Pessoa.Nome ");
        }

        /// <summary>
        /// Returns every member with no filter, sorted by name, as an open reader the caller must
        /// close.
        /// </summary>
        public IDataReader BuscaCom()
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            return dd.GetDataReader(@"Select Pessoa.CodPessoa,Pessoa.CodPessoa,Pessoa.Nome,Endereco,Cidades.Nome as Ciddade,Pessoa.Uf,Pessoa.CPF,Pessoa.TelFixo,Pessoa.Status,Pessoa.Observacao,Conveniados.credito,Conveniados.matricula,Conveniados.compras,Conveniados.saldo
                                    from conveniados
                                      inner join Pessoa  on Pessoa.CodPessoa = Conveniados.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade order by Pessoa.Nome");
        }
        /// <summary>
        /// Accepts a comma-separated list of codes and keeps only the parts made of digits.
        /// </summary>
        public IDataReader BuscaCom(string Codigo)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            // Example: " 12, a3, ,45" is split and trimmed to "12", "a3", "", "45". Only "12" and
            // "45" pass the check, so the result is "12,45".
            var codigos = string.Join(",", (Codigo ?? "").Split(',').Select(c => c.Trim()).Where(c => c.Length > 0 && c.All(char.IsDigit)));
            return dd.GetDataReader(@"Select Pessoa.CodPessoa,Pessoa.CodPessoa,Pessoa.Nome,(Endereco +' ' + bairro) as Endereco,Cidades.Nome as Cidade,Pessoa.Uf,Pessoa.CPF,Pessoa.TelFixo,Pessoa.Status,Pessoa.Observacao,Conveniados.credito,Conveniados.matricula,Conveniados.compras,Conveniados.saldo,Conveniados.CodConvenio from conveniados
                                    inner join Pessoa  on Pessoa.CodPessoa = Conveniados.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade WHERE Conveniados.CodPessoa in(" + codigos + ") order by Pessoa.Nome");
        }

        /// <summary>
        /// Filters by CodConvenio like Buscar(string), but joins address and neighbourhood and also
        /// returns CEP and CodConvenio.
        /// </summary>
        public IDataReader BuscarCom(string empresa, byte tes)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.AddParametros("@CodConvenio", empresa);
            return dd.GetDataReader(@"Select Pessoa.CodPessoa,Pessoa.Nome,(Endereco + ' ' + Bairro) as Endereco,Cidades.Nome as Cidade, Pessoa.Uf,Pessoa.CPF, Pessoa.TelFixo, Pessoa.Status, Pessoa.Observacao, Conveniados.credito, Conveniados.matricula,Conveniados.compras, Conveniados.saldo, Conveniados.CodConvenio, Pessoa.CEP from conveniados 
inner join Pessoa on Pessoa.CodPessoa = Conveniados.CodPessoa LEFT JOIN Cidades On Cidades.CodMunicipio = Pessoa.CodCidade 
 WHERE CodConvenio = @CodConvenio Order by Pessoa.Nome ");
        }

        /// <summary>
        /// Expects a Conveniados row for codConv and reads only the first row. COALESCE turns a
        /// null credito or compras into 0 before the conversion to double. The reader is closed
        /// before the values are returned.
        /// </summary>
        public SaldoConvenio GetSaldo(int codConv)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            SaldoConvenio sconv;
            sconv = default(SaldoConvenio);
            var dr = dd.GetDataReader("Select COALESCE(credito,0)as limite,COALESCE(compras,0)as compras from Conveniados where CodPessoa=" + codConv, false, CommandType.Text);
            dr.Read();
            sconv.Limite = Convert.ToDouble(dr.GetValue(0));
            sconv.Compras = Convert.ToDouble(dr.GetValue(1));
            dr.Close();
            return sconv;
        }

        /// <summary>
        /// Changes only Credito for the member. The limit is passed as a parameter, while the code
        /// is written into the SQL text.
        /// </summary>
        public void AlterarLimite(int CodConv, double Limite)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.AddParametros("@Credito", Limite);
            dd.ExecuteNonQuery("Update DETNEW..Conveniados Set Credito = @Credito Where CodPessoa =" + CodConv, eTipoReplicacao.REPLICAR);
        }

        /// <summary>
        /// Here 'A' is shown as 'Ativo' and every other value as 'Bloqueado', which is the reverse
        /// of ListarConsulta, where only 'B' counts as blocked. Rows with status 'E' are left out.
        /// </summary>
        public DataTable BuscaComSite(string Empresa)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.AddParametros("@CodConvenio", Empresa);
            return dd.GetDataTable(@"select Pessoa.CodPessoa,Matricula,Pessoa.Nome,Credito,Compras,CASE WHEN Conveniados.Status = 'A' THEN 'Ativo' ELSE 'Bloqueado' END as Status 
  from Conveniados 
   inner join Pessoa 
  on Pessoa.CodPessoa = Conveniados.CodPessoa 
   where CodConvenio = @CodConvenio And Conveniados.Status <>'E' order by Pessoa.Nome");
        }

        /// <summary>
        /// Lists the member's purchases with status 'A' in Historico..ComprasConvenio up to the end
        /// of the given day. SET DATEFORMAT dmy makes the server read the dd/MM/yyyy literal as day
        /// first. Appending 23:59:59 includes purchases made at any time on that day.
        /// </summary>
        public DataTable ConsultaSaldo(int CodConv, DateTime Data)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            return dd.GetDataTable(@"SET DATEFORMAT dmy; 
  select Data,CAST(Autorizacao as Varchar) +' - ' + 'TERMINAL ' + CAST(Terminal as varchar) as Descricao,
CAST(Parcela as varchar)+'/' + CAST(TotParc as varchar) as Parcela, Valor 
from Historico..ComprasConvenio 
  where CodPessoa =" + CodConv + @" and Status ='A' 
  and Data <='" + Data.ToString("dd/MM/yyyy 23:59:59") + "'");

        }
        #region STATUS



        /// <summary>
        /// Runs the replicated status update first and then opens a reader. When status is "A", the
        /// "where 0=1" query returns the same columns with no rows. For any other status it returns
        /// the member's purchases with status 'P' or 'A'. The caller must close the reader.
        /// </summary>
        public IDataReader AlterarStatus(int CodConv, string status)
        {
            DataBaseHelper dd = new DataBaseHelper();
            dd.LimparParametros();
            dd.AddParametros("@Status", status);
            dd.ExecuteNonQuery("UPDATE DETNEW..Conveniados Set Status = @Status WHERE CodPessoa =" + CodConv, eTipoReplicacao.REPLICAR);
            return dd.GetDataReader(status == "A" ? "SET DATEFORMAT dmy;Select CodPessoa,CodEmpresa,Terminal,Registro,autorizacao,data," +
                                                    "CAST(parcela as varchar) + ' de '+ cast(TotParc as varchar) as parcela, valor,status from Historico..ComprasConvenio where 0=1"
                : "SET DATEFORMAT dmy;Select CodPessoa,CodEmpresa,Terminal,Registro,autorizacao,data,CAST(parcela as varchar) "
                 + "+ ' de '+ cast(TotParc as varchar) as parcela, valor,status from Historico..ComprasConvenio where CodPessoa =" + CodConv + " AND Status in('P','A')");

        }

        #endregion


        /// <summary>
        /// Sets the status back to 'A' only while credito is above compras. Example: credito 500
        /// and compras 500 changes no row, and the status stays as it was.
        /// </summary>
        public static void DesbloquearClienteConveniadoCaixa(int conveniado)
        {
            DataBaseHelper bd = new DataBaseHelper();
            bd.LimparParametros();
            bd.ExecuteNonQuery($"UPDATE DETNEW..Conveniados Set Status ='A' WHERE CodPessoa = {conveniado} and credito > compras", eTipoReplicacao.REPLICAR);
        }

        /// <summary>
        /// Returns the count given by ExecuteNonQuery. The delete is sent with
        /// eTipoReplicacao.DELETAR and an array holding only the current store number.
        /// </summary>
        public int    RemoverConveniado(int idConveniado)
        {
            DataBaseHelper bd = new DataBaseHelper();
            bd.LimparParametros();
            return bd.ExecuteNonQuery($"DELETE FROM [soldarenNEW].[dbo].[Conveniados] WHERE  CodPessoa = {idConveniado}", eTipoReplicacao.DELETAR, new int[] { GerenciadorStatico.NumeroLoja });
        }
    }
    /// <summary>
    /// Each dependent is identified by the pair IdDependente and IdConveniado, so dependent ids are
    /// numbered separately for each member.
    /// </summary>
    [DalviZa.Db.DataBase(NOME = "DETNEW..")]
    public class ConveniadoDependentes
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int IdDependente { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int IdConveniado { get; set; }

        public string NomeDependente { get; set; }

        public bool Permitido { get; set; }

        public string Telefone { get; set; }

        public decimal Limite { get; set; }


        /// <summary>
        /// Updates the row matched by the composite key. Unlike the Conveniados writes, no
        /// replication type is passed.
        /// </summary>
        public static void Editar(ConveniadoDependentes dependentes)
        {
            DbHelper bd = new DbHelper();
            bd.ExecuteNonQueryObjeto(dependentes, eTipoPersistencia.ALTERAR);
        }

        /// <summary>
        /// Returns the highest IdDependente for the member plus one. Example: existing ids 1, 2 and
        /// 5 give 6, and a member with no dependents gives COALESCE(NULL,0)+1 = 1.
        /// </summary>
        public static int IdMaximoDependente(int idConveniado)
        {
            return Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($@"SELECT COALESCE(MAX(CAST(IdDependente as int)),0)+1 
 FROM [soldarenNEW].[dbo].[ConveniadoDependentes] where IdConveniado = {idConveniado}")));
        }

        public static void Inserir(ConveniadoDependentes dependentes)
        {
            DbHelper bd = new DbHelper();
            bd.ExecuteNonQueryObjeto(dependentes, eTipoPersistencia.INSERIR);
        }
        public static void Delete(ConveniadoDependentes dependentes)
        {
            DbHelper bd = new DbHelper();
            bd.ExecuteNonQueryObjeto(dependentes, eTipoPersistencia.EXCLUIR);
        }

        /// <summary>
        /// Maps each row by hand into a new object. No matching rows give an empty list, not null.
        /// </summary>
        public static List<ConveniadoDependentes> BuscarDependentes(int idConveniado)
        {
            DataTable dados = DAL.GetDataTable(CommandSql.Select($@"SELECT [IdDependente],[IdConveniado],[NomeDependente],[Limite],[Permitido],[Telefone] 
 FROM [soldarenNEW].[dbo].[ConveniadoDependentes] where IdConveniado = {idConveniado}"));

            return dados.Rows.Cast<DataRow>().Select(r =>
            new ConveniadoDependentes()
            {
                Telefone = r["Telefone"].ToString(),
                IdConveniado = r["IdConveniado"].ToInt32(),
                IdDependente = Convert.ToInt32(r["IdDependente"]),
                Limite = Convert.ToDecimal(r["Limite"]),
                NomeDependente = r["NomeDependente"].ToString(),
                Permitido = Convert.ToBoolean(r["Permitido"])
            }).ToList();
        }
    }
}
