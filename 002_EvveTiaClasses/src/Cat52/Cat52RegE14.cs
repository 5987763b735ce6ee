/*
 * Writes Cat52RegE14 records and clears stored ones, through two separate paths and tables.
 * SetGravarRegistros inserts three columns per record into Caixa..Cat52RegE14 through a
 * DataBaseHelper instance. SetZerarRegistros deletes from SpedCat52RegE14 through the static DAL
 * helper. The two methods share no state, and neither calls the other.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Cat52
{
    public class Cat52RegE14
    {
        #region Properties
        public string NumFabricante { get; set; }
        public int CodEmpresa { get; set; }
        public string Modelo { get; set; }
        public string NumeroUsuario { get; set; }
        public string COO { get; set; }
        public string CCF { get; set; }
        public DateTime DataEmissao { get; set; }
        public decimal ValorBruto { get; set; }
        public decimal Desconto { get; set; }
        public string TipoDesconto { get; set; }
        public decimal Acrescimo { get; set; }
        public string TipoAcrescimo { get; set; }
        public decimal ValorLiquido { get; set; }
        public string Cancelado { get; set; }
        public decimal CanceladoAcrescimo { get; set; }
        public string OrdemDescontoAcrescimo { get; set; }
        public string NumECF { get; set; }
        public string CpfCnpj { get; set; }
        #endregion

        /// <summary>
        /// Inserts each record with its own ExecuteNonQuery call. Only NumFabricante, COO and
        /// Cancelado are written; the other properties are ignored. An empty list executes nothing.
        /// </summary>
        public static void SetGravarRegistros(List<Cat52RegE14> lstReg14)
        {
            StringBuilder sqlInsert = new StringBuilder();

            sqlInsert.Append("Insert Into Caixa..Cat52RegE14 ");
            sqlInsert.Append("(NumeroFabricante,COO,Cancelado) ");
            sqlInsert.Append("Values(@NumeroFabricante,@COO,@Cancelado) ");

            DataBaseHelper helper = new DataBaseHelper();
            helper.LimparParametros();

            foreach (var regE14 in lstReg14)
            {
                // Parameters are cleared and re-added on every pass, so each execution is built
                // from the current record's three values.
                helper.LimparParametros();
                helper.AddParametros("@NumeroFabricante", regE14.NumFabricante);
                helper.AddParametros("@COO", regE14.COO);
                helper.AddParametros("@Cancelado", regE14.Cancelado);
                helper.ExecuteNonQuery(sqlInsert.ToString(), eTipoReplicacao.Nenhuma, null, true, CommandType.Text);
            }
        }

        public static void SetZerarRegistros(Cat52RegE14 registro14)
        {
            StringBuilder sqlDel = new StringBuilder();
            sqlDel.Append("Delete From SpedCat52RegE14 ");
            sqlDel.Append("Where NumeroFabricante = @1 ");
            sqlDel.Append("And CodigoEmpresa = @2 ");
            sqlDel.Append("And DataEmissao = @3 ");

            IDbCommand DelCommand = DAL.ObjectCommand();
            DelCommand.CommandText = sqlDel.ToString();
            DelCommand.Parameters.Add(DAL.ObjectParameter("@1", registro14.NumFabricante));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@2", registro14.CodEmpresa));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@3", registro14.DataEmissao));

            DAL.ExecuteNonQuery(DelCommand);

        }
    }
}
