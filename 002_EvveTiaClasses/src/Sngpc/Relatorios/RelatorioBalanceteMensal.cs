/*
 * Builds the two tables behind a monthly balance report for one store. The caller first sets the
 * store, the period, the list codes and the form fields. ConsultarSaidas then returns the movement
 * rows, and also reloads DadosLoja as a side effect. ConsultarDadosFormulario returns the header
 * row. Both queries run as text commands with a 120 timeout through this instance's DbHelper.
 */
using System;
using DalviZa.Db;
using System.Data;

namespace EvveTia.Classes.Sngpc.Relatorios
{
    public class RelatorioBalanceteMensal
    {
        #region Atributos
        /// <summary>
        /// Each report object holds its own helper, which is shared by both of its query methods.
        /// </summary>
        DbHelper _db = new DbHelper();
        #endregion

        #region Propriedades
        public DateTime DataInicial { get; set; }

        public int NumeroDaLoja { get; set; }

        public DateTime DataFinal { get; set; }

        public DateTime DataInventario { get; set; }

        public uint NumeroExercicio { get; set; }

        public uint Mes { get; set; }

        public string NumeroLicenca { get; set; }

        public string Listas { get; set; }

        public DadosLoja DadosLoja { get; set; } 
        public string NomeFarmaceutico { get; set; }


        #endregion

        #region Métodos
        public DataTable ConsultarSaidas()
        {
            // Store data is reloaded on every call, so DadosLoja matches NumeroDaLoja at query
            // time. A store with no company row makes this throw before the movement query runs.
            this.DadosLoja = new DadosLoja(NumeroDaLoja);
            this.DadosLoja.ConsultarDadosLoja();
            // Returns one row per DCB, product, prescription number and date, and prescriber. It
            // covers type 2 movements flagged IsBalancete in the inclusive date range and sums
            // their quantities. The description is split at its first space, so "ABC 10MG" gives
            // "ABC" and " 10MG". QtdPrescrita takes Obs_mov as an integer, falls back to the
            // quantity, and keeps the largest value per group. Listas goes verbatim into IN(...),
            // so it must already be comma-separated SQL list text.
            var query = string.Format(@"select 0 as Id_mov,
                         ProdSngpc.codDCB as CodDCB,
	                     COALESCE(DCB.Descricao_Dcb, 'NÃO IDENTIFICADO') as DescricaoDCB,
	                     SUBSTRING( Produto.descricaoProduto,0,CHARINDEX(' ',Produto.descricaoProduto)) as DescricaoProduto,
	                     SUBSTRING(Produto.descricaoProduto, CHARINDEX(' ', Produto.descricaoProduto), 50) as Apresentacao,
	                     Numero_Rec as NumNotaReceita, 
	                     Data_Rec as DataNota,
	                     Nome_Presc as NomeMedico, 
	                     Registro_Presc as NumCRM,
	                     SUM(Quantidade_Mov) as QtdDisponivel, 
	                     MAX(cast(COALESCE(Obs_mov, cast(Quantidade_mov as varchar)) as int)) as QtdPrescrita
                         from SNGPC..Movimentacoes
                         inner join SNGPC..Receitas on ID_Rec = NumDocumento_Mov
                         and Loja_Rec = Loja_Mov
                         left join SNGPC..Prescritores on Id_Presc = Prescritor_Rec
                         inner join DETNEW..Produto on Produto.CodProduto = CodProd_Mov
                         inner join DETNEW..ProdSngpc on CodProd_Mov = ProdSngpc.CodProduto
                         left join SNGPC..DCB on CAST(Numero_Dcb as varchar) = ProdSngpc.coddcb
                         where Tipo_Mov = 2
                         and Cast(Data_Mov as Date) Between '{0}' AND '{1}'
                         and Loja_Mov = {2}
                         and ProdSngpc.Lista in({3})
                         AND IsBalancete = 1
                         GROUP BY codDCB,DCB.Descricao_Dcb,descricaoProduto,Numero_Rec,Data_Rec,Nome_Presc,Registro_Presc
                         ORDER BY descricaoProduto"
                        , DataInicial.ToString("dd/MM/yyyy"), DataFinal.ToString("dd/MM/yyyy"), NumeroDaLoja, Listas);

            return _db.GetDataTable(DbHelper.CriarComando(query, 120, CommandType.Text), false); ;
        }

        public DataTable ConsultarDadosFormulario()
        {
            // The exercise number round-trips through text: 15 gives "015" and then 15, and 0
            // gives "00" and then 0. A value above int.MaxValue makes Convert.ToInt32 throw
            // OverflowException.
            string NumeroExercicioStr = Convert.ToInt32("0" + NumeroExercicio.ToString()).ToString();

            // Yields one header row per matching store, with the form values written as literals.
            // Single quotes in the pharmacist name and licence are doubled so they stay inside
            // their quoted literal, and a null name or licence becomes ''. Listas is inserted
            // unquoted, so it is read as a SQL expression for the Lista column.
            var query = "select 0 as Id_rec, " +
                        "RazaoSocial as RazaoSocial," +
                        "Endereco +' ' + Bairro +' '+ Cidades.Nome +' - ' + Cidades.UF  as Endereco," +
                        $"'{NomeFarmaceutico?.Replace("'", "''")}' as Farmaceutico," +
                        $"{NumeroExercicioStr} as Exercicio," +
                        $"'{Mes.ToString()}' as Mes," +
                        $"'{NumeroLicenca?.Replace("'", "''")}' as NumeroLicenca," +
                        $"{Listas} as Lista" +
                        " from DETNEW..EmpresaNf " +
                        " inner join DETNEW..Cidades on Cidades.CodMunicipio = EmpresaNf.CodCidade " +
                        $" where CodEmpresa = {NumeroDaLoja}";


            return _db.GetDataTable(DbHelper.CriarComando(query, 120, CommandType.Text), false); ;
        } 
        #endregion
    }
}
