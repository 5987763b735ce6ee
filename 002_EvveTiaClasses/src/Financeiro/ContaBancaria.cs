/*
 * Models bank accounts stored in ContaBancaria and reads them back joined with Bancos, so each
 * loaded account carries a Bancos object with the bank's name. Both list queries copy each column
 * by hand from a data reader into new objects. Writes go through ManipularContaBancaria, which
 * routes to Inserir, Editar or Deletar. Each of those hands the whole object to
 * DbHelper.ExecuteNonQueryObjeto with JOB replication. Write methods catch every exception and
 * report it as false.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Data.Common;
using EvveTia.Classes.Config;
using DalviZa.Db;

namespace EvveTia.Classes.Financeiro
{
    [DataBase(TABELA = "ContaBancaria")]
    public class ContaBancaria
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Id { get; set; }
        public int CodEmpresa { get; set; }
        public int NumBanco { get; set; }
        /// <summary>
        /// Only the two list queries fill this property, from the joined NomeBanco; its NumBanco
        /// repeats the account's own NumBanco.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public Bancos Banco { get; set; }

        public int NumAgencia { get; set; }
        /// <summary>
        /// Check digits default to "0", and the StringLength attributes allow one character each.
        /// </summary>
        [Display(Name = "Digito Verificador Agência")]
        [StringLength(1)]
        public string DVAgencia { get; set; } = "0";
        public int NumConta { get; set; }
        [StringLength(1)]
        public string DVConta { get; set; } = "0";
        /// <summary>
        /// Defaults to "0", with a length limit of 10.
        /// </summary>
        [StringLength(10)]
        public string ConvenioPag { get; set; } = "0";
        /// <summary>
        /// Backing field for SaldoInicial, hidden from the debugger view; the property reads and
        /// writes it with no checks.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        decimal _saldoInicial = 0;

        public decimal SaldoInicial
        {
            get { return _saldoInicial; }
            set { _saldoInicial = value; }
        }
            

        /// <summary>
        /// Defaults to the moment the object is constructed, not to any stored date.
        /// </summary>
        public DateTime DataSaldo { get; set; } = DateTime.Now;

        public string Descricao { get; set; }

        /// <summary>
        /// Combo box label. For example, NumConta 12345 with Descricao "Main" gives "12345 - Main".
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoParaComboBox => $"{NumConta} - {Descricao}";

        /// <summary>
        /// The INNER JOIN leaves out accounts whose NumBanco has no row in Bancos. There is no
        /// ORDER BY, so rows come in database order.
        /// </summary>
        public static List<ContaBancaria> GetContaBancarias()
        {
            var dbHelper = new DbHelper();
            var dataReader = dbHelper.GetDataReader(DbHelper.CriarComando(@"
            SELECT Id
                , CodEmpresa
                , ContaBancaria.NumBanco
                , NomeBanco
                , NumAgencia
                , DVAgencia
                , NumConta
                , DVConta
                , Descricao
                , ConvenioPag
                , SaldoInicial
                , DataSaldo
                FROM detnew..ContaBancaria
                inner join detnew..Bancos on Bancos.NumBanco = ContaBancaria.NumBanco", 120, CommandType.Text));

            var lista = new List<ContaBancaria>();
            while (dataReader.Read())
            {
                lista.Add(new ContaBancaria()
                {
                    Id = ((IDataRecord)dataReader)["Id"].ToInt32(),
                    CodEmpresa = ((IDataRecord)dataReader)["CodEmpresa"].ToInt32(),
                    NumBanco = ((IDataRecord)dataReader)["NumBanco"].ToInt32(),

                    Banco = new Bancos()
                    {
                        NumBanco = ((IDataRecord)dataReader)["NumBanco"].ToInt32(),
                        NomeBanco = ((IDataRecord)dataReader)["NomeBanco"].ToString(),
                   
                    },

                    NumAgencia = ((IDataRecord)dataReader)["NumAgencia"].ToInt32(),
                    DVAgencia = ((IDataRecord)dataReader)["DVAgencia"].ToString(),
                    NumConta = ((IDataRecord)dataReader)["NumConta"].ToInt32(),
                    DVConta = ((IDataRecord)dataReader)["DVConta"].ToString(),
                    ConvenioPag = ((IDataRecord)dataReader)["ConvenioPag"].ToString(),
                    SaldoInicial = ((IDataRecord)dataReader)["SaldoInicial"].ToDecimal(),
                    DataSaldo = Convert.ToDateTime(((IDataRecord)dataReader)["DataSaldo"]),
                    Descricao = ((IDataRecord)dataReader)["Descricao"].ToString()
                });
            }

            return lista;
        }


        /// <summary>
        /// Returns the accounts of one company at one bank, sorted by NumConta. Both ids are
        /// written straight into the SQL text.
        /// </summary>
        public static List<ContaBancaria> ConsultarContasBancarias(int codEmpresa, int numBanco)
        {
            var dbHelper = new DbHelper();

            var dataReader = dbHelper.GetDataReader(DbHelper.CriarComando($@"
            SELECT Id
                , CodEmpresa
                , ContaBancaria.NumBanco
                , NomeBanco
                , NumAgencia
                , DVAgencia
                , NumConta
                , DVConta
                , ConvenioPag
                , SaldoInicial
                , DataSaldo
                , Descricao
                FROM detnew..ContaBancaria
                INNER JOIN detnew..Bancos ON Bancos.NumBanco = ContaBancaria.NumBanco
                WHERE ContaBancaria.CodEmpresa = {codEmpresa} 
                AND ContaBancaria.NumBanco = {numBanco}
                ORDER BY ContaBancaria.NumConta", 120, CommandType.Text));

            var lista = new List<ContaBancaria>();
            while (dataReader.Read())
            {
                lista.Add(new ContaBancaria()
                {
                    Id = ((IDataRecord)dataReader)["Id"].ToInt32(),
                    CodEmpresa = ((IDataRecord)dataReader)["CodEmpresa"].ToInt32(),
                    NumBanco = ((IDataRecord)dataReader)["NumBanco"].ToInt32(),

                    Banco = new Bancos()
                    {
                        NumBanco = ((IDataRecord)dataReader)["NumBanco"].ToInt32(),
                        NomeBanco = ((IDataRecord)dataReader)["NomeBanco"].ToString(),

                    },

                    NumAgencia = ((IDataRecord)dataReader)["NumAgencia"].ToInt32(),
                    DVAgencia = ((IDataRecord)dataReader)["DVAgencia"].ToString(),
                    NumConta = ((IDataRecord)dataReader)["NumConta"].ToInt32(),
                    DVConta = ((IDataRecord)dataReader)["DVConta"].ToString(),
                    ConvenioPag = ((IDataRecord)dataReader)["ConvenioPag"].ToString(),
                    SaldoInicial = ((IDataRecord)dataReader)["SaldoInicial"].ToDecimal(),
                    DataSaldo = Convert.ToDateTime(((IDataRecord)dataReader)["DataSaldo"]),
                    Descricao = ((IDataRecord)dataReader)["Descricao"].ToString()
                });
            }

            return lista;


        }

        /// <summary>
        /// With idConta above 0, the WHERE clause limits the query to that Id. With 0 or less there
        /// is no filter at all. The loop overwrites saldo on each row, so the result is the
        /// SaldoInicial of the last row read; for example, rows 100 then 250 give 250. No matching
        /// rows, including an account whose bank is missing from Bancos, gives 0.
        /// </summary>
        public static decimal ConsultarSaldoInicial(int idConta)
        {
            string whereIdConta = string.Empty;
            if (idConta > 0)
            {
                whereIdConta = $" WHERE ContaBancaria.Id = {idConta}; ";
            }
        var dbHelper = new DbHelper();
            var dataReader = dbHelper.GetDataReader(DbHelper.CriarComando($@"
            SELECT SaldoInicial
                FROM detnew..ContaBancaria
                INNER JOIN detnew..Bancos ON Bancos.NumBanco = ContaBancaria.NumBanco
                " + whereIdConta, 120, CommandType.Text));
            decimal saldo = 0;
            while (dataReader.Read())
            {
                saldo = ((IDataRecord)dataReader)["SaldoInicial"].ToDecimal();
            }

            return saldo;

        }


        /// <summary>
        /// Works on the account passed in, not on this instance. Any value other than INSERIR,
        /// ALTERAR or EXCLUIR throws ArgumentOutOfRangeException instead of returning false.
        /// </summary>
        public bool ManipularContaBancaria(ContaBancaria contaBancaria, eTipoPersistencia persistencia)
        {
            switch (persistencia)
            {
                case eTipoPersistencia.INSERIR:
                    return Inserir(contaBancaria);
                case eTipoPersistencia.ALTERAR:
                    return Editar(contaBancaria);
                case eTipoPersistencia.EXCLUIR:
                    return Deletar(contaBancaria);
                default:
                    throw new ArgumentOutOfRangeException(nameof(persistencia), persistencia, null);
            }
        }

        /// <summary>
        /// Any exception from the delete is swallowed and returned as false, so the caller gets no
        /// error detail.
        /// </summary>
        private bool Deletar(ContaBancaria contaBancaria)
        {
            try
            {
                var dbHelper = new DbHelper();
                dbHelper.ExecuteNonQueryObjeto(contaBancaria,
                    eTipoPersistencia.EXCLUIR, eTipoReplicacao.JOB);
                return true;
            }
            catch
            {
                return false;
            }
          
        }

        /// <summary>
        /// Updates through the object-based helper and, like Deletar, turns any exception into
        /// false.
        /// </summary>
        private bool Editar(ContaBancaria contaBancaria)
        {
            try
            {
                var dbHelper = new DbHelper();
                dbHelper.ExecuteNonQueryObjeto(contaBancaria,
                    eTipoPersistencia.ALTERAR, eTipoReplicacao.JOB);
                return true;
            }
            catch
            {
                return false;
            }
          
        }

        /// <summary>
        /// Overwrites any Id the caller set with the current highest Id plus one; for example, a
        /// highest Id of 41 gives 42. If the insert then fails, the object keeps that new Id even
        /// though no row was stored.
        /// </summary>
        private bool Inserir(ContaBancaria contaBancaria)
        {
            try
            {
                contaBancaria.Id = (contaBancaria.GetMaxId(nameof(contaBancaria.Id)) + 1).ToInt32();
                var dbHelper = new DbHelper();
                dbHelper.ExecuteNonQueryObjeto(contaBancaria,
                    eTipoPersistencia.INSERIR, eTipoReplicacao.JOB);
                return true;
            }
            catch
            {
                return false;
            }
         
        }
    }
}
