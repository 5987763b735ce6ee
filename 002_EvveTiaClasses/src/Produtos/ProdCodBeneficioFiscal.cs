/*
 * Stores, per product, company, CST and UF, the parts of a fiscal benefit code and composes them
 * into cBenef. Lookups select by product, company and CST; Gravar replaces a row by first deleting
 * on those same three fields and then inserting, both through DbHelper with replication. Validar
 * collects readable messages for missing required fields, one per line.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdCodBeneficioFiscal
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CST { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string UF { get; set; }
        /// <summary>
        /// Finalidade and Beneficio are single digits and Sequencia at most four, so cBenef keeps a
        /// fixed width. Validar does not check these ranges.
        /// </summary>
        [Range(0,9)]
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Finalidade { get; set; }
        [Range(0, 9)]
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Beneficio { get; set; }
        [Range(0, 9999)]
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Sequencia { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; } = -2;
        [Coluna(NAO_MAPEADA = true)]
        public string cBenef =>
            string.IsNullOrEmpty(UF) ? string.Empty 
            : $"{UF}{Finalidade}{Beneficio}{Sequencia.ToString().PadLeft(4, '0')}".Trim();

        /// <summary>
        /// Matches on product, company and CST but not UF.
        /// </summary>
        public static Produtos.ProdCodBeneficioFiscal GetCodBeneficioFiscal(long codProduto, int codLoja, string codCstCson)
        {
            System.Data.IDbCommand cmd = DbHelper.CriarComando
                ($"SELECT * FROM DETNEW..ProdCodBeneficioFiscal WHERE CodProduto = @CodProduto AND CodEmpresa = @CodEmpresa AND CST = @CST");
            cmd.AddParametros("@CodProduto", codProduto);
            cmd.AddParametros("@CodEmpresa", codLoja);
            cmd.AddParametros("@CST", codCstCson);
            return new DbHelper().GetObjeto<Produtos.ProdCodBeneficioFiscal>(cmd);
        }

        public static List<Produtos.ProdCodBeneficioFiscal> GetCodBeneficiosFiscais(int codLoja = 0)
        {
            // A negative codLoja drops the WHERE clause and returns every company; the default 0
            // returns only company 0's rows.
            System.Data.IDbCommand cmd = DbHelper.CriarComando
                ($"SELECT * FROM DETNEW..ProdCodBeneficioFiscal{(codLoja < 0 ? string.Empty : " WHERE CodEmpresa = @CodEmpresa")};");
            if(codLoja >= 0) cmd.AddParametros("@CodEmpresa", codLoja);
            return new DbHelper().GetListaObjetos<Produtos.ProdCodBeneficioFiscal>(cmd);
        }

        public static void Deletar(ProdCodBeneficioFiscal prodCodBeneficioFiscal)
        {
            try
            {
                System.Data.IDbCommand cmd = DbHelper.CriarComando
                    ("DELETE FROM DETNEW..ProdCodBeneficioFiscal WHERE CodProduto = @CodProduto AND CodEmpresa = @CodEmpresa AND CST = @CST");
                cmd.AddParametros("@CodProduto", prodCodBeneficioFiscal.CodProduto);
                cmd.AddParametros("@CodEmpresa", prodCodBeneficioFiscal.CodEmpresa);
                cmd.AddParametros("@CST", prodCodBeneficioFiscal.CST);
                // Any error is swallowed, so callers get no sign that the delete failed.
                new DbHelper().ExecuteNonQuery(cmd, eTipoReplicacao.REPLICACAO_BARTER, lReplicate: true);
            }
            catch { }
        }

        public static bool Gravar(ProdCodBeneficioFiscal prodCodBeneficioFiscal)
        {
            try
            {
                // The delete matches product, company and CST only, so a row for the same three
                // fields with another UF is also replaced. A failed delete is silent, and the
                // insert still runs.
                Deletar(prodCodBeneficioFiscal);
                new DbHelper().ExecuteNonQueryObjeto(prodCodBeneficioFiscal, 
                    eTipoPersistencia.PERSISTENCIA_INCLUIR, 
                    eTipoReplicacao.REPLICACAO_BARTER, lReplicate: true);
                return true;
            }
            catch
            {
                // Returns false when the insert throws.
                return false;
            }
        }

        public static string Validar(ProdCodBeneficioFiscal prodCodBeneficioFiscal)
        {
            StringBuilder sb = new StringBuilder();

            if (string.IsNullOrEmpty(prodCodBeneficioFiscal.CST))
            {
                sb.AppendLine("O CST/CSON deve ser informado.");
            }
            if (string.IsNullOrEmpty(prodCodBeneficioFiscal.UF))
            {
                sb.AppendLine("O UF deve ser informado.");
            }
            if (!(prodCodBeneficioFiscal.CodProduto > 0))
            {
                sb.AppendLine("O Produto deve ser informado.");
            }
            if (prodCodBeneficioFiscal.CodEmpresa < 0)
            {
                sb.AppendLine("A Loja deve ser informada.");
            }

            // Returns an empty string when all checks pass; otherwise each failed check adds one
            // line.
            return sb.ToString();
        }
    }
}
