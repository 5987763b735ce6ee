/*
 * Reads bank rows from the BANCOS table in DETNEW into Bancos objects, either every bank or only
 * banks referenced by a company's bank accounts.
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
    [DataBase(TABELA = "Bancos")]
    public class Bancos
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int NumBanco { get; set; }
        public String NomeBanco { get; set; }

        /// <summary>
        /// An instance method, so a caller needs a Bancos object just to list all banks; the rows
        /// come back unordered from SELECT *.
        /// </summary>
        public List<Bancos> GetBancos()
        {
            DbHelper dbHelper = new DbHelper();
            IDbCommand sql = DbHelper.CriarComando("SELECT * FROM DETNEW..BANCOS", 120, CommandType.Text);
            return dbHelper.GetListaObjetos<Bancos>(sql);
        }

    
        /// <summary>
        /// The subquery takes each distinct NumBanco from ContaBancaria for codEmpresa, so a bank
        /// with several accounts appears once. codEmpresa is written straight into the SQL text,
        /// and the result is sorted by NomeBanco.
        /// </summary>
        public static List<Bancos> ConsultarBancosQueTenhamContasCadastradas(int codEmpresa)
        {
            DbHelper dbHelper = new DbHelper();

            IDbCommand sql = DbHelper.CriarComando($"SELECT * FROM DETNEW..BANCOS WHERE BANCOS.NumBanco IN (SELECT DISTINCT ContaBancaria.NumBanco FROM DETNEW..ContaBancaria WHERE codempresa = {codEmpresa}) ORDER BY Bancos.NomeBanco", 120, CommandType.Text);
            return dbHelper.GetListaObjetos<Bancos>(sql);
        }
    }
}
