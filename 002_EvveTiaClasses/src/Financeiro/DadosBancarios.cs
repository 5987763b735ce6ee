/*
 * Loads a company's bank and boleto settings from the DadosBancarios table, either every row for
 * the company or only the rows for one bank number. It also lists the BANCO_BOLETO enumerator
 * entries that match the banks registered for that company. Both Buscar overloads run a
 * parameterised SELECT through DataBaseHelper and hand the open reader to CarregarDadosBancarios.
 * That method maps each row to an object by column position and then disposes the reader.
 * BuscarBanco goes through the AcessoDados layer instead.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using DalviZa.Db;

namespace EvveTia.Classes.Financeiro
{
    /// <summary>
    /// Holds one row of DadosBancarios. Both Buscar overloads return lists, which are empty when
    /// the company has no matching row.
    /// </summary>
    public class DadosBancarios
    {
        /// <summary>
        /// Número da Empresa
        /// </summary>
        public int CodEmpresa { get; set; }

        /// <summary>
        /// Código do Banco, utilizado para a geração do boleto (BancoNet)
        /// </summary>
        public int NumBanco { get; set; }

        /// <summary>
        /// Número da agência sem o DV
        /// </summary>
        public int NumAgencia { get; set; }

        /// <summary>
        /// Dígito verificador da agência
        /// </summary>
        public string DVAgencia { get; set; }

        /// <summary>
        /// Número da conta sem o DV
        /// </summary>
        public int NumConta { get; set; }

        /// <summary>
        /// Dígito verificador da conta
        /// </summary>
        public string DVConta { get; set; }

        /// <summary>
        /// Dígito verificador da Ag/Conta
        /// </summary>
        public string DVAgConta { get; set; }

        /// <summary>
        /// Número do convênio de pagamentos presente no boleto
        /// </summary>
        public string ConvenioPag { get; set; }

        /// <summary>
        /// Carteira de cobrança
        /// </summary>
        public string Carteira { get; set; }

        /// <summary>
        /// Número do convênio de recebimentos
        /// </summary>
        public string ConvenioRec { get; set; }

        /// <summary>
        /// Sequencial inicial do nosso número
        /// </summary>
        public Int64 NossoNumIni { get; set; }

        /// <summary>
        /// Sequencial Final do nosso número
        /// </summary>
        public Int64 NossoNumFim { get; set; }

        /// <summary>
        /// Sequencial Atual do nosso número
        /// </summary>
        public Int64 NossoNumAtu { get; set; }

        /// <summary>
        /// Tipo de emissão dos bolsetos (0- Empresa /1- Banco)
        /// </summary>
        public Int32 TipoEmissaoRec { get; set; }

        /// <summary>
        /// Busca os dados bancários de uma determinada empresa
        /// </summary>
        public static List<DadosBancarios> Buscar(int codEmpresa)
        {
            DataBaseHelper dbHlp = new DataBaseHelper();
            dbHlp.LimparParametros();
            dbHlp.AddParametros("@CodEmpresa", codEmpresa);
            // The column order here must match the EnumDadosBancarios positions that
            // CarregarDadosBancarios reads. The NossoNumFin column fills the NossoNumFim property.
            IDataReader dr = dbHlp.GetDataReader(@"SELECT
	                                        CodEmpresa
                                          , NumBanco
                                          , NumAgencia
                                          , DVAgencia
                                          , NumConta
                                          , DVConta
                                          , ConvenioPag
                                          , Carteira
                                          , NossoNumIni
                                          , NossoNumFin
                                          , NossoNumAtu
                                          , TipoEmissaoRec
                                          , DVAgConta
                                          , ConvenioRec
                                        from
	                                        DadosBancarios
                                        Where
	                                        CodEmpresa = @CodEmpresa");
            return CarregarDadosBancarios(dr);
        }
        /// <summary>
        /// Narrows the first overload to one bank. codBanco is sent as a string parameter and
        /// compared with NumBanco by the server.
        /// </summary>
        public static List<DadosBancarios> Buscar(int codEmpresa, string codBanco)
        {
            DataBaseHelper dbHlp = new DataBaseHelper();
            dbHlp.LimparParametros();
            dbHlp.AddParametros("@CodEmpresa", codEmpresa);
            dbHlp.AddParametros("@NumBanco", codBanco);
            // Uses the same column list and order as the other overload, because both feed the
            // same mapper.
            IDataReader dr = dbHlp.GetDataReader(@"SELECT
	                                        CodEmpresa
                                          , NumBanco
                                          , NumAgencia
                                          , DVAgencia
                                          , NumConta
                                          , DVConta
                                          , ConvenioPag
                                          , Carteira
                                          , NossoNumIni
                                          , NossoNumFin
                                          , NossoNumAtu
                                          , TipoEmissaoRec
                                          , DVAgConta
                                          , ConvenioRec
                                        from
	                                        DadosBancarios
                                        Where
	                                        CodEmpresa = @CodEmpresa and NumBanco = @NumBanco");
            return CarregarDadosBancarios(dr);
        }

        /// <summary>
        /// Retorna os dados Bancarios e gera no objeto
        /// </summary>
        private static List<DadosBancarios> CarregarDadosBancarios(IDataReader dr)
        {
            // The list is returned empty, not null, when the reader has no rows.
            List<DadosBancarios> lstRet = new List<DadosBancarios>();
            // using (dr) disposes the reader after the last row, or when a conversion throws, so
            // callers must not use it afterwards.
            using (dr)
            while (dr.Read())
            {
                // Prefixing "0" lets a NULL or empty numeric value convert to 0 instead of
                // throwing. DBNull concatenates as an empty string, so the result is "0", which is
                // 0; a stored 1234 becomes "01234", which is 1234. CodEmpresa has no prefix, since
                // every row was selected by that code.
                lstRet.Add(
                    new DadosBancarios()
                    {
                        CodEmpresa = Convert.ToInt32(dr.GetValue((int)EnumDadosBancarios.CODIGO))
                      , NumBanco = Convert.ToInt32("0"+dr.GetValue((int)EnumDadosBancarios.BANCO))
                      , NumAgencia = Convert.ToInt32("0"+dr.GetValue((int)EnumDadosBancarios.AGENCIA))
                      , DVAgencia = Convert.ToString(dr.GetValue((int)EnumDadosBancarios.AG_DIGITO))
                      , NumConta = Convert.ToInt32("0"+dr.GetValue((int)EnumDadosBancarios.CONTA))
                      , DVConta = Convert.ToString(dr.GetValue((int)EnumDadosBancarios.CONTA_DIGITO))
                      , DVAgConta = Convert.ToString(dr.GetValue((int)EnumDadosBancarios.DIGITO_AGCONTA))
                      , ConvenioPag = Convert.ToString(dr.GetValue((int)EnumDadosBancarios.CONVENIOPAG))
                      , Carteira = Convert.ToString(dr.GetValue((int)EnumDadosBancarios.CARTEIRA))
                      , ConvenioRec = Convert.ToString(dr.GetValue((int)EnumDadosBancarios.CONVENIOREC))
                      , NossoNumIni = Convert.ToInt64("0" + dr.GetValue((int)EnumDadosBancarios.NOSSO_INI)?.ToString())
                      , NossoNumFim = Convert.ToInt64("0" + dr.GetValue((int)EnumDadosBancarios.NOSSO_FIM)?.ToString())
                      , NossoNumAtu = Convert.ToInt64("0" + dr.GetValue((int)EnumDadosBancarios.NOSSO_ATU)?.ToString())
                      , TipoEmissaoRec = Convert.ToInt32("0" + dr.GetValue((int)EnumDadosBancarios.TIPO_EMISSAO_REC)?.ToString())
                    }
                    );
            }
            return lstRet;
        }

        /// <summary>
        /// Returns the Enumeradores entries in the BANCO_BOLETO group whose CodEnum matches a
        /// NumBanco of the company. The match uses IN, so a bank with several DadosBancarios rows
        /// does not repeat the entry.
        /// </summary>
        public static List<Enumeradores> BuscarBanco(int CodEmpresa)
        {
            System.Text.StringBuilder b = new System.Text.StringBuilder();
            b.Append("Select Numero,DescrEnum,CodEnum,Descricao ");
            b.Append("From  Enumeradores  ");
            b.Append("Where Numero = @1 ");
            b.Append("AND  CodEnum IN(select NumBanco from DadosBancarios where codEmpresa = @2) ");

            var cmd = AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = b.ToString();
            // @1 carries the enumerator group number and @2 the company code.
            cmd.Parameters.Add(AcessoDados.DAL.ObjectParameter("@1", (int)eEnumerador.BANCO_BOLETO));
            cmd.Parameters.Add(AcessoDados.DAL.ObjectParameter("@2", CodEmpresa));
            return AcessoDados.Gerenciador.ListT<Geral.Enumeradores>(cmd);
        }
    }
}
