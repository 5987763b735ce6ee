/*
 * Maps ProdFabricante rows with DataAnnotations length and required rules and a display string
 * combining code and name. The read methods return all rows, a caller-filtered list or one record
 * by code. Save goes through DbHelper.ExecuteNonQueryObjeto, and an insert first takes the next
 * code from MaxCodigo. ContaDependentes and MaxCodigo delegate to DataBaseExtensoes with fixed
 * table and column names.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdFabricante
    {
        [Coluna(CHAVE_PRIMARIA = true)]

        public int CodFabricante { get; set; }
        [MaxLength(100, ErrorMessage = "A Razão Social do fabricante conter no máximo 100 caracteres.")]

        public string RazaoSocial { get; set; } = string.Empty;
        [Required(ErrorMessage = "O nome fantasia do fabricante deve conter 2 ou mais caracteres.")]
        [MinLength(2, ErrorMessage = "O nome fantasia do fabricante conter 2 ou mais caracteres.")]
        [MaxLength(100, ErrorMessage = "O nome fantasia do fabricante conter no máximo 100 caracteres.")]

        public string NomeFantasia { get; set; } = string.Empty;

        [MaxLength(50, ErrorMessage = "O contado do fabricante deve conter no máximo 50 caracteres.")]

        public string Contato { get; set; } = string.Empty;

        [MaxLength(50, ErrorMessage = "O email do fabricante deve conter no máximo 50 caracteres.")]

        public string Email { get; set; } = string.Empty;

        public decimal Desconto { get; set; }

        /// <summary>
        /// Not mapped to a column. Code 7 with NomeFantasia "Alfa" gives "7 | Alfa".
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string ProdFabricanteFull => string.Format("{0} | {1}", CodFabricante, NomeFantasia);

        /// <summary>
        /// The where text is appended after the table name as-is, so it must be a full clause such
        /// as "WHERE ...", or empty to return every row. Desconto is cast to decimal(18,2) in every
        /// read.
        /// </summary>
        public static List<ProdFabricante> Buscar(string where)
        {
            DbHelper dbHelper = new DbHelper();

            return dbHelper.GetListaObjetos<ProdFabricante>(DbHelper.CriarComando(
                    $"SELECT CodFabricante,RazaoSocial,NomeFantasia,Contato,Email,cast(Desconto as decimal(18,2)) as Desconto FROM ProdFabricante " + where, 120, CommandType.Text));
        }

        /// <summary>
        /// LimparParametros runs before the parameter is added so the command starts with none. If
        /// several rows matched, the last one read would win. With no match, the result has
        /// CodFabricante 0 and empty strings.
        /// </summary>
        public static ProdFabricante Buscar(int codFabricante)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            dbHelper.AddParametros("@CodFabricante", codFabricante);
            ProdFabricante prodFabricante = new ProdFabricante();
            using (IDataReader dr = dbHelper.GetDataReader("SELECT CodFabricante,RazaoSocial,NomeFantasia,Contato,Email,cast(Desconto as decimal(18,2)) as Desconto FROM ProdFabricante WHERE CodFabricante = @CodFabricante;", false, CommandType.Text))
            while (dr.Read())
            {
                prodFabricante.CodFabricante = Convert.ToInt32(dr["CodFabricante"]);
                prodFabricante.RazaoSocial = Convert.ToString(dr["RazaoSocial"]);
                prodFabricante.NomeFantasia = Convert.ToString(dr["NomeFantasia"]);
                prodFabricante.Contato = Convert.ToString(dr["Contato"]);
                prodFabricante.Email = Convert.ToString(dr["Email"]);
                prodFabricante.Desconto = Convert.ToDecimal(dr["Desconto"]);
            }
            return prodFabricante;
        }

        public static List<ProdFabricante> Buscar()
        {
            DbHelper dbHelper = new DbHelper();

            return dbHelper.GetListaObjetos<ProdFabricante>(DbHelper.CriarComando(
                    "SELECT CodFabricante,RazaoSocial,NomeFantasia,Contato,Email,cast(Desconto as decimal(18,2)) as Desconto FROM DETNEW..ProdFabricante", 120, CommandType.Text));
        }

        /// <summary>
        /// Passes Produto and CodFabricante to DataBaseExtensoes.GetCountOnForeignkey along with
        /// the code, and converts the returned value to int.
        /// </summary>
        public static int ContaDependentes(int codFabricante)
        {
            return DataBaseExtensoes.GetCountOnForeignkey("Produto", "CodFabricante", codFabricante).ToInt32();
        }

        public static int MaxCodigo()
        {
            return DataBaseExtensoes.GetMaxId("ProdFabricante", "CodFabricante").ToInt32();
        }

        /// <summary>
        /// For INSERCAO, the code is set on obj before saving, so the caller sees it: a current
        /// maximum of 41 gives 42. Other persistence types keep the code already on obj. The return
        /// value is whatever ExecuteNonQueryObjeto returns.
        /// </summary>
        public static int Salvar(ProdFabricante obj, eTipoPersistencia persistencia)
        {
            if (persistencia == eTipoPersistencia.INSERCAO)
                obj.CodFabricante = ProdFabricante.MaxCodigo() + 1;
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteNonQueryObjeto<ProdFabricante>(obj, persistencia, eTipoReplicacao.REPLIC_REALIZADA, null, true);
        }
    }
}
