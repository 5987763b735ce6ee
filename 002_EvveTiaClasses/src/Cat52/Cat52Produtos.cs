/*
 * Writes Cat52 product rows and E01 register rows to the SpedCat52Produtos and SpedCat52RegE01
 * tables through the DAL helper, always with named parameters. Products are inserted as a batch of
 * one command per list item. A separate method clears a company's products for one period. The two
 * methods are independent, so replacing a period's products means calling SetZerarRegistros before
 * SetGravarProdutosCat52. E01 rows replace themselves: one delete keyed by the first list item
 * runs, then the batch of inserts.
 */
using System.Collections.Generic;
using System.Data;
using System.Text;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Cat52
{
    public class Cat52Produtos
    {
        public long CodigoProduto { get; set; }

        public string CodigoBarra { get; set; }

        public string DescricaoProduto { get; set; }

        public string UnidadeMedida { get; set; }

        public decimal AliquotaIcms { get; set; }

        /// <summary>
        /// Periodo and CodigoEmpresa together select the rows SetZerarRegistros deletes.
        /// </summary>
        public int Periodo { get; set; }

        public int CodigoEmpresa { get; set; }

        public string CodigoNCM { get; set; }

        public static void SetGravarProdutosCat52(List<Cat52Produtos> lstProdutosCat52)
        {
            StringBuilder strSql = new StringBuilder();
           
            strSql.Append("Insert into SpedCat52Produtos ");
            strSql.Append("(CodigoProduto,DescricaoProduto, ");
            strSql.Append("UnidadeMedida,AliquotaIcms, ");
            strSql.Append("Periodo,CodigoEmpresa,CodigoNCM,CodigoBarra) ");
            strSql.Append("Values(@1,@2,@3,@4,@5,@6,@7,@8) ");

            List<IDbCommand> _lstcmd = new List<IDbCommand>();

            foreach (Cat52Produtos prodcat52 in lstProdutosCat52)
            {
                // Each item gets a fresh command, since adding @1..@8 to a shared command would
                // stack a second set of same-named parameters.
                IDbCommand _cmd = DAL.ObjectCommand();
                _cmd.CommandText = strSql.ToString();
                _cmd.Parameters.Add(DAL.ObjectParameter("@1",
                                                            prodcat52.CodigoProduto));
                _cmd.Parameters.Add(DAL.ObjectParameter("@2",
                                                            prodcat52.DescricaoProduto));
                _cmd.Parameters.Add(DAL.ObjectParameter("@3",
                                                            prodcat52.UnidadeMedida));
                _cmd.Parameters.Add(DAL.ObjectParameter("@4",
                                                            prodcat52.AliquotaIcms));
                _cmd.Parameters.Add(DAL.ObjectParameter("@5",
                                                            prodcat52.Periodo));
                _cmd.Parameters.Add(DAL.ObjectParameter("@6",
                                                            prodcat52.CodigoEmpresa));
                _cmd.Parameters.Add(DAL.ObjectParameter("@7",
                                                            prodcat52.CodigoNCM));
                _cmd.Parameters.Add(DAL.ObjectParameter("@8",
                                                            prodcat52.CodigoBarra));

                _lstcmd.Add(_cmd);
            }

            DAL.ExecuteListCommand(_lstcmd);
        }

        /// <summary>
        /// Reads only CodigoEmpresa and Periodo from the argument. For company 3 and period 5,
        /// every product row with those two values is deleted, whatever its product code.
        /// </summary>
        public static void SetZerarRegistros(Cat52Produtos produtocat52)
        {
            StringBuilder strSql = new StringBuilder();

            strSql.Append("Delete From SpedCat52Produtos ");
            strSql.Append("Where CodigoEmpresa = @1 ");
            strSql.Append("And Periodo = @2 ");

            IDbCommand _cmd = DAL.ObjectCommand();
            _cmd.CommandText = strSql.ToString();
            _cmd.Parameters.Add(DAL.ObjectParameter("@1",
                                                        produtocat52.CodigoEmpresa));
            _cmd.Parameters.Add(DAL.ObjectParameter("@2",
                                                        produtocat52.Periodo));

            DAL.ExecuteNonQuery(_cmd);
        }
    }
    public class Cat52RegE01
    {
        public int CodEmpresa { get; set; }

        public int Periodo { get; set; }

        /// <summary>
        /// DataEmissao is not written by SetGravarRegistros.
        /// </summary>
        public System.DateTime DataEmissao { get; set; }

        public string NumFabricante { get; set; }

        public string Modelo { get; set; }

        public string NumECF { get; set; }

        /// <summary>
        /// The delete takes company, NumFabricante and period from lstRegE01[0] only, so every item
        /// is expected to share them; items with other values are inserted without their old rows
        /// being cleared. An empty list throws ArgumentOutOfRangeException on that index before
        /// anything runs.
        /// </summary>
        public static void SetGravarRegistros(List<Cat52RegE01> lstRegE01)
        {
            StringBuilder strSql = new StringBuilder();

            //Excluir dados antes da inserção...
            strSql.Append("Delete From SpedCat52RegE01 ");
            // Table columns are named NumeroFabricante and NumeroCaixaECF where the properties are
            // NumFabricante and NumECF.
            strSql.Append("Where CodigoEmpresa = @1 ");
            strSql.Append("And NumeroFabricante = @2 ");
            strSql.Append("And Periodo = @3 ");

            IDbCommand _cmd = DAL.ObjectCommand();
            _cmd.CommandText = strSql.ToString();
            _cmd.Parameters.Add(DAL.ObjectParameter("@1",
                                                        lstRegE01[0].CodEmpresa));
            _cmd.Parameters.Add(DAL.ObjectParameter("@2",
                                                        lstRegE01[0].NumFabricante));
            _cmd.Parameters.Add(DAL.ObjectParameter("@3", lstRegE01[0].Periodo));

            // The delete runs on its own call, before any insert command is built.
            DAL.ExecuteNonQuery(_cmd);

            strSql = new StringBuilder();
            strSql.Append("Insert Into SpedCat52RegE01 ");
            strSql.Append("(CodigoEmpresa,Periodo,NumeroFabricante,");
            strSql.Append("Modelo,NumeroCaixaECF) ");
            strSql.Append("Values(@1,@2,@3,@4,@5) ");

            List<IDbCommand> _lstcmd = new List<IDbCommand>();

            foreach (Cat52RegE01 regE01 in lstRegE01)
            {
                // The _cmd variable is reused, so after the loop it holds the last insert command,
                // which is the one disposed below.
                _cmd = DAL.ObjectCommand();
                _cmd.CommandText = strSql.ToString();
                _cmd.Parameters.Add(DAL.ObjectParameter("@1", regE01.CodEmpresa));
                _cmd.Parameters.Add(DAL.ObjectParameter("@2", regE01.Periodo));
                _cmd.Parameters.Add(DAL.ObjectParameter("@3", regE01.NumFabricante));
                _cmd.Parameters.Add(DAL.ObjectParameter("@4", regE01.Modelo));
                _cmd.Parameters.Add(DAL.ObjectParameter("@5", regE01.NumECF));

                _lstcmd.Add(_cmd);
            }
            DAL.ExecuteListCommand(_lstcmd);
            _cmd.Dispose();
            _lstcmd = null;
        }

    }
}
