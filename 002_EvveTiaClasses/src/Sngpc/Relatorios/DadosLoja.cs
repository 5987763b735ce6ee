/*
 * Loads a store's company name, phone, CNPJ and one combined address line from the company and
 * city tables into four string properties. The constructor fixes the store code.
 * ConsultarDadosLoja must be called before the properties hold anything; until then they stay
 * null.
 */
using EvveTia.Classes.AcessoDados;
using System.Data;

namespace EvveTia.Classes.Sngpc.Relatorios
{
    public class DadosLoja
    {
        #region Atributos

        private int _numeroLoja;

        #endregion

        #region Propriedades

        public string CNPJ { get; set; }

        public string RazaoSocial { get; set; }

        public string Endereco { get; set; }

        public string Telefone { get; set; }
        #endregion

        #region Construtures
        public DadosLoja(int numeroLoja)
        {
            _numeroLoja = numeroLoja;
        } 
        #endregion

        #region Methods
        public void ConsultarDadosLoja()
        {
            // The address is joined in SQL as street, district, city and state, so S, B, C and U
            // give "S, B, C - U". string.Format writes the store code straight into the text.
            var strQuery = string.Format("select " +
                                        "Telefone as Telefone, " +
                                        "RazaoSocial as RazaoSocial, " +
                                        "Endereco+', ' + Bairro+', '+ Cidades.Nome +' - ' + Cidades.UF  as Endereco, " +
                                        "cnpj as CNPJ " +
                                        "from DETNEW..EmpresaNf " +
                                        "inner join DETNEW..Cidades on Cidades.CodMunicipio = EmpresaNf.CodCidade " +
                                        "where CodEmpresa = {0}", _numeroLoja);
            DataTable dtLoja = DAL.GetDataTable(CommandSql.Select(strQuery));

            // Only the first row is read. If no company matches the code, Rows[0] throws
            // IndexOutOfRangeException and the properties keep their previous values.
            this.CNPJ = dtLoja.Rows[0]["CNPJ"].ToString();
            this.RazaoSocial = dtLoja.Rows[0]["RazaoSocial"].ToString();
            this.Endereco = dtLoja.Rows[0]["Endereco"].ToString();
            this.Telefone = dtLoja.Rows[0]["Telefone"].ToString();
        }
        #endregion
    }
}
