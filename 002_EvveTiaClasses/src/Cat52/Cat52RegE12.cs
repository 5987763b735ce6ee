/*
 * Stores Cat52RegE12 rows in SpedCat52RegE12, and reads, bulk-inserts and replaces rows of
 * Caixa..ReducoesPaf. SetGravarRegistros first deletes what is stored for one company,
 * manufacturer number and issue date, then inserts one row per item. Every method builds
 * parameterised SQL text, wraps it in a command from DAL.ObjectCommand and passes it to a DAL
 * execute or bulk-copy call. No state is kept between calls; the properties only carry one row's
 * values into SetGravarRegistros.
 */
using EvveTia.Classes.AcessoDados;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Cat52
{
    public class Cat52RegE12
    {
        #region Propriedades
        public int CodEmpresa { get; set; }
        public DateTime DataEmissao { get; set; }
        public string NumFabricante { get; set; }
        public string NumECF { get; set; }
        public string CRO { get; set; }
        public string CRZ { get; set; }
        public string COO { get; set; }
        public decimal GTInicial { get; set; }
        public decimal GTFinal { get; set; }
        public decimal ValorVendaBruta { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Grava os registros E12
        /// </summary>
        /// <param name="lstRegE12"></param>
        public static void SetGravarRegistros(List<Cat52RegE12> lstRegE12)
        {
            // Everything stored for the first item's company, manufacturer number and issue date
            // is removed before inserting, so running again with the same list replaces rows
            // rather than adding them. The list must not be empty, since lstRegE12[0] throws
            // ArgumentOutOfRangeException before any SQL runs. Items whose keys differ from the
            // first item's are inserted without a delete.
            StringBuilder sqlDel = new StringBuilder();
            sqlDel.Append("Delete From SpedCat52RegE12 ");
            sqlDel.Append("Where CodigoEmpresa = @1 ");
            sqlDel.Append("And NumeroFabricante = @2 ");
            sqlDel.Append("And DataEmissao = @3 ");

            IDbCommand DelCommand = DAL.ObjectCommand();
            DelCommand.CommandText = sqlDel.ToString();

            DelCommand.CommandText = sqlDel.ToString();

            DelCommand.Parameters.Add(DAL.ObjectParameter("@1", lstRegE12[0].CodEmpresa));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@2", lstRegE12[0].NumFabricante));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@3", lstRegE12[0].DataEmissao));

            DAL.ExecuteNonQuery(DelCommand);

            // The builder is reused for the insert text. Its column list puts DataEmissao second,
            // so here @2 is the date and @3 the manufacturer, which is the reverse of the delete
            // above.
            sqlDel = new StringBuilder();
            sqlDel.Append("Insert Into SpedCat52RegE12 ");
            sqlDel.Append("(CodigoEmpresa,DataEmissao,NumeroFabricante, ");
            sqlDel.Append("NumeroCaixaECF,CRO,CRZ,COO, ");
            sqlDel.Append("GTInicial,GTFinal,ValorVendaBruta) ");
            sqlDel.Append("Values(@1,@2,@3,@4,@5,@6,@7,@8,@9,@10) ");

            List<IDbCommand> lstCommand = new List<IDbCommand>();
            // Each item gets its own command with ten parameters. The same SQL text then runs once
            // per row when the whole list is passed to DAL.ExecuteListCommand, after the delete
            // has already executed.
            foreach (Cat52RegE12 reg12 in lstRegE12)
            {
                IDbCommand command = DAL.ObjectCommand();
                command.CommandText = sqlDel.ToString();
                command.Parameters.Add(DAL.ObjectParameter("@1", reg12.CodEmpresa));
                command.Parameters.Add(DAL.ObjectParameter("@2", reg12.DataEmissao));
                command.Parameters.Add(DAL.ObjectParameter("@3", reg12.NumFabricante));
                command.Parameters.Add(DAL.ObjectParameter("@4", reg12.NumECF));
                command.Parameters.Add(DAL.ObjectParameter("@5", reg12.CRO));
                command.Parameters.Add(DAL.ObjectParameter("@6", reg12.CRZ));
                command.Parameters.Add(DAL.ObjectParameter("@7", reg12.COO));
                command.Parameters.Add(DAL.ObjectParameter("@8", reg12.GTInicial));
                command.Parameters.Add(DAL.ObjectParameter("@9", reg12.GTFinal));
                command.Parameters.Add(DAL.ObjectParameter("@10", reg12.ValorVendaBruta));
                lstCommand.Add(command);
            }

            DAL.ExecuteListCommand(lstCommand, false);
            DelCommand.Dispose();
            lstCommand = null;

        }

        /// <summary>
        /// Returns all columns of the company's rows whose DtaMovimento falls in the range, sorted
        /// by date and then Serie. Between includes both ends, so dataInicial 1 March and dataFinal
        /// 31 March return rows dated on both of those days.
        /// </summary>
        public static DataTable ReducaoZ(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            StringBuilder sqlSelect = new StringBuilder();

            sqlSelect.Append("Select * ");
            sqlSelect.Append("From Caixa..ReducoesPaf RZ ");
            sqlSelect.Append("Where RZ.CodEmpresa = @codigoEmpresa ");
            sqlSelect.Append("And RZ.DtaMovimento Between @dataInicial And @dataFinal ");
            sqlSelect.Append("Order By RZ.DtaMovimento,RZ.Serie ");

            IDbCommand SelectCommand = DAL.ObjectCommand();
            SelectCommand.CommandText = sqlSelect.ToString();

            SelectCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            SelectCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            SelectCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            return DAL.GetDataTable(SelectCommand);
        }

        /// <summary>
        /// Passes the table straight to DAL.BulkCopy. Unlike AlterarReducaoZ, nothing is deleted
        /// first.
        /// </summary>
        public static void IncluirReducaoZ(DataTable dtb, string tableName)
        {
            DAL.BulkCopy(dtb, tableName);
        }

        /// <summary>
        /// Works as a replace: rows of Caixa..ReducoesPaf with the given series and movement date
        /// are deleted, then dtb is bulk-copied into tableName. The delete is keyed on series and
        /// date only, not on company. It always targets Caixa..ReducoesPaf whatever tableName says,
        /// so the pair replaces rows only when tableName names that same table.
        /// </summary>
        public static void AlterarReducaoZ(DataTable dtb, string tableName, string serie, DateTime dataMov)
        {
            StringBuilder sqlDel = new StringBuilder();

            sqlDel.Append("Delete From Caixa..ReducoesPaf ");
            sqlDel.Append("Where Serie = @serie ");
            sqlDel.Append("And dtamovimento = @dtamovimento ");

            IDbCommand DelCommand = DAL.ObjectCommand();
            DelCommand.CommandText = sqlDel.ToString();

            DelCommand.Parameters.Add(DAL.ObjectParameter("@serie", serie));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@dtamovimento", dataMov));

            DAL.ExecuteNonQuery(DelCommand);

            DAL.BulkCopy(dtb, tableName);
        }
        #endregion
    }
}
