/*
 * Stores lists of Cat52RegE13 rows in SpedCat52RegE13 in the same way as the E12 records. A single
 * delete clears the company, manufacturer number and issue date of the first item. Then one
 * parameterised insert per item is sent together through DAL.ExecuteListCommand. The class keeps
 * no state; its properties carry one row's values into SetGravarRegistros.
 */
using EvveTia.Classes.AcessoDados;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Cat52
{
    public class Cat52RegE13
    {
        #region Propriedades
        public int CodEmpresa { get; set; }
        public DateTime DataEmissao { get; set; }
        public string NumFabricante { get; set; }
        public string NumECF { get; set; }
        public string CRZ { get; set; }
        public string CodTotalizador { get; set; }
        public decimal AliquotaIcms { get; set; }
        public string CstIcms { get; set; }
        public decimal ValorTotalizador { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Grava os registros E13
        /// </summary>
        /// <param name="lstRegE13"></param>
        public static void SetGravarRegistros(List<Cat52RegE13> lstRegE13)
        {
            // The list needs at least one item, since lstRegE13[0] throws on an empty list before
            // anything is deleted. Only the first item's keys are cleared, so an item with a
            // different company, manufacturer or date is inserted alongside rows that are already
            // stored.
            StringBuilder sqlDel = new StringBuilder();
            sqlDel.Append("Delete From SpedCat52RegE13 ");
            sqlDel.Append("Where CodigoEmpresa = @1 ");
            sqlDel.Append("And NumeroFabricante = @2 ");
            sqlDel.Append("And DataEmissao = @3 ");

            IDbCommand DelCommand = DAL.ObjectCommand();
            DelCommand.CommandText = sqlDel.ToString();

            DelCommand.Parameters.Add(DAL.ObjectParameter("@1", lstRegE13[0].CodEmpresa));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@2", lstRegE13[0].NumFabricante));
            DelCommand.Parameters.Add(DAL.ObjectParameter("@3", lstRegE13[0].DataEmissao));

            DAL.ExecuteNonQuery(DelCommand);

            // Parameters follow the column list, not the property order: @7 is ValorTotalizador
            // for ValorAcumuladoTotalizador, @8 is AliquotaIcms and @9 is CstIcms. Adding a column
            // means keeping the column name, placeholder and parameter in step.
            sqlDel = new StringBuilder();
            sqlDel.Append("Insert into SpedCat52RegE13 ");
            sqlDel.Append("(CodigoEmpresa,DataEmissao,NumeroFabricante, ");
            sqlDel.Append("NumeroCaixaECF,CRZ,CodigoTotalizador, ");
            sqlDel.Append("ValorAcumuladoTotalizador,AliquotaIcms,CstIcms) ");
            sqlDel.Append("Values(@1,@2,@3,@4,@5,@6,@7,@8,@9) ");

            List<IDbCommand> lstCommand = new List<IDbCommand>();
            foreach (Cat52RegE13 reg13 in lstRegE13)
            {
                IDbCommand command = DAL.ObjectCommand();
                command.CommandText = sqlDel.ToString();
                command.Parameters.Add(DAL.ObjectParameter("@1", reg13.CodEmpresa));
                command.Parameters.Add(DAL.ObjectParameter("@2", reg13.DataEmissao));
                command.Parameters.Add(DAL.ObjectParameter("@3", reg13.NumFabricante));
                command.Parameters.Add(DAL.ObjectParameter("@4", reg13.NumECF));
                command.Parameters.Add(DAL.ObjectParameter("@5", reg13.CRZ));
                command.Parameters.Add(DAL.ObjectParameter("@6", reg13.CodTotalizador));
                command.Parameters.Add(DAL.ObjectParameter("@7", reg13.ValorTotalizador));
                command.Parameters.Add(DAL.ObjectParameter("@8", reg13.AliquotaIcms));
                command.Parameters.Add(DAL.ObjectParameter("@9", reg13.CstIcms));
                lstCommand.Add(command);
            }

            // The delete has already executed by this point. DelCommand is disposed only after the
            // inserts have been sent.
            DAL.ExecuteListCommand(lstCommand, false);
            DelCommand.Dispose();
            lstCommand = null;
        }
        #endregion

    }
}
