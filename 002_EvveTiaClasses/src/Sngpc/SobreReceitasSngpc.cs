/*
 * Reads and updates prescription records. Two update methods write a seller code or a confirmation
 * flag onto one prescription row and report the outcome as a bool instead of throwing. The search
 * runs one SQL batch that splits each pre-sale's semicolon-separated prescription field into rows.
 * It then returns every type 2 movement in a period with its prescription, prescriber, buyer and
 * seller. The C# side folds these rows into one Receita per prescription id, with that
 * prescription's products attached.
 */
using EvveTia.Classes.Config;
using DalviZa;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace EvveTia.Classes.Sngpc
{
    public static class SobreReceitasSngpc
    {
        #region Atributos
        /// <summary>
        /// Static, so one helper is shared by every caller of GravarVendedorReceita. The other two
        /// methods declare a local db, which hides this field inside them.
        /// </summary>
        public static DbHelper db = new DbHelper();

        #endregion

        #region Métodos

        public static bool GravarVendedorReceita(Receita r)
        {
            try
            {
                // Both ids are integers written straight into the text. The update matches on
                // ID_Rec alone, with no store filter.
                db.ExecuteNonQuery(DbHelper.CriarComando($"UPDATE sngpc..[Receitas]  "
                                                       + $"SET [CodVendedor_Rec] = {r.IdVendedor} WHERE Receitas.ID_Rec = {r.IdReceita}", 120, CommandType.Text),
                                   default(DalviZa.Db.eTipoReplicacao), null, true);

                return true;
            }
            catch (Exception ex)
            {
                // Any failure is reported to the user in a message box and turned into false, so
                // the exception does not reach the caller.
                MessageBox.Show(ex.Message);
                return false;
            }
        }

        public static bool CofirmarReceita(Receita receita)
        {
            var db = new DataBaseHelper();
            // Clears any parameters left on the helper before the parameterless command runs.
            db.LimparParametros();

            try
            {
                // Confirmada maps to 1 or 0. The row must match both the id and Geral.NumeroLoja,
                // so a prescription from another store is left unchanged and the method still
                // returns true.
                db.ExecuteNonQuery(
                    $"UPDATE [SNGPC].[dbo].[Receitas] set Confirm_Rec  = {(receita.Confirmada ? 1 : 0)} " +
                    $"where ID_Rec = {receita.IdReceita} and Loja_Rec = {Classes.Geral.Geral.NumeroLoja}",
                    default(DalviZa.Db.eTipoReplicacao), null, true, System.Data.CommandType.Text);
                return true;
            }
            catch (Exception)
            {
                // The error is swallowed without a message; the caller sees only false.
                return false;
            }
        }

        /// <summary>
        /// Busca a receita do período e traz todos os produtos da receita junto
        /// </summary>
        public static List<Receita> BuscaReceitasPorPeriodoComProdutos(int codEmpresa, DateTime dInicial, DateTime dFinal)
        {
            var receitasTotais = new List<Receita>();

            var db = new DbHelper();

            // The batch walks this store's PreVenda rows whose Receita is not blank. It appends
            // ";" and splits on each ";" into @TTemp, so "12;15" becomes "12;15;" and yields ids
            // 12 and 15. The SELECT then returns one row per type 2 movement of the store whose
            // date falls in the inclusive range. Inner joins drop movements without a
            // prescription, prescriber or product. Buyer, pre-sale and seller are left-joined, so
            // a prescription listed in two pre-sales returns each of its movements twice.
            var strQuery = DbHelper.CriarComando(
                $"DECLARE @CodEmpresaCur int\r\n                                                            DECLARE @NumPrevendaCur numeric(18,0)\r\n                                                            DECLARE @ReceitaCur varchar(max)\r\n                                                            DECLARE @NumVendedor int\r\n\r\n                                                            /*DECLARANDO UM CURSOR QUE IRÁ PERCORRER CADA PREVENDA QUE TENHA RECEITA*/\r\n                                                            DECLARE cursorTeste CURSOR FOR\r\n\t                                                            SELECT CodEmpresa, \r\n\t\t                                                                NumPrevenda, \r\n\t\t                                                                Receita + ';' as Receita,\r\n\t\t                                                                NumVendedor\r\n\t                                                            FROM DETNEW..PreVenda\r\n\t                                                            WHERE LTRIM(RTRIM(Receita))  <> ''\r\n\t                                                            AND CodEmpresa = {codEmpresa}\r\n\r\n                                                            OPEN cursorTeste\r\n\r\n                                                            /*INSERINRO OS RESULTADOS NAS VÁRIAVES*/\r\n                                                            FETCH NEXT FROM cursorTeste INTO @CodEmpresaCur, @NumPrevendaCur, @ReceitaCur, @NumVendedor\r\n\r\n                                                            DECLARE @TTemp AS TABLE (CodEmpresa Int, NumPrevenda Numeric(18,0), Receita Int, NumVendedor int)\r\n\r\n                                                            /*ENQUANTO HOUVER LINHA NO CURSOR CONTINUA*/\r\n                                                            WHILE @@FETCH_STATUS = 0\r\n\t                                                            BEGIN \r\n\t\t                                                            DECLARE @NAME NVARCHAR(max)\r\n\t\t                                                            DECLARE @POS INT\r\n\r\n\t\t                                                            WHILE CHARINDEX(';', @ReceitaCur) > 0 \r\n\t\t\t                                                            BEGIN \r\n\t\t\t\t                                                            SET @POS = CHARINDEX(';', @ReceitaCur)\r\n\t\t\t\t                                                            SET @NAME = SUBSTRING(@ReceitaCur, 1, @POS - 1)\r\n\r\n\t\t\t\t                                                            INSERT INTO @TTemp\r\n\t\t\t\t                                                            SELECT @CodEmpresaCur, @NumPrevendaCur, @NAME, @NumVendedor\r\n\t\t\t\t                                                            SET @ReceitaCur = SUBSTRING(@ReceitaCur, @POS + 1, LEN(@ReceitaCur) - @POS)\r\n\t\t\t                                                            END\r\n\t\t\t                                                            /*PASSANDO PARA PROXIMA LINHA*/\r\n\t\t                                                            FETCH NEXT FROM cursorTeste INTO @CodEmpresaCur, @NumPrevendaCur, @ReceitaCur, @NumVendedor\r\n\t                                                            END\r\n\r\n                                                            -- Fechando Cursor para leitura\r\n                                                            CLOSE cursorTeste\r\n \r\n                                                            -- Finalizado o cursor\r\n                                                            DEALLOCATE cursorTeste\r\n\r\n\t\r\n                                                            SELECT\r\n                                                                    NumDocumento_Mov,\r\n                                                                    Id_Rec,\r\n                                                                    CodProd_mov,\r\n                                                                    Lote_mov,\r\n                                                                    DescricaoProduto,\r\n                                                                    Quantidade_mov,\r\n\t                                                                Numero_Rec,\r\n                                                                    Data_Rec,\r\n                                                                    Data_mov,\r\n\t                                                                Prevenda.NumPrevenda,\r\n\t                                                                Nome_Presc,\r\n\t                                                                coalesce(Nome_Comp, '') as Nome,\r\n\t                                                                coalesce(NomePac_Rec, '') as NomePac_Rec,\r\n\t                                                                SexoPac_Rec,\r\n\t                                                                NomeVendedor,\r\n                                                                    CodVendedor_rec,\r\n                                                                    Confirm_rec,\r\n                                                                    EnvioIMS,\r\n                                                                    Tipo_rec,\r\n                                                                    NumRegistroMs_Mov\r\n                                                            FROM SNGPC..Movimentacoes\r\n                                                            inner join SNGPC..Receitas on Receitas.ID_Rec = NumDocumento_Mov\r\n                                                            and Receitas.Loja_Rec = Loja_Mov\r\n                                                            inner join sngpc..Prescritores on Prescritores.Id_Presc = Prescritor_Rec\r\n                                                            inner join detnew..produto on produto.codproduto = CodProd_mov\r\n                                                            left join sngpc..Comprador on Comprador.Id_Comp = Receitas.Comprador_Rec\r\n                                                            left join @TTemp AS Prevenda on PreVenda.Receita = cast(Receitas.ID_Rec as varchar(max))\r\n                                                            AND PreVenda.CodEmpresa = Receitas.Loja_Rec\r\n                                                            left join detnew..Vendedor on Vendedor.CodVendedor = Prevenda.NumVendedor\r\n                                                            WHERE cast(Data_Mov as date) between '{dInicial.ToString("dd/MM/yyyy")}' and '{dFinal.ToString("dd/MM/yyyy")}'\r\n                                                            AND Loja_Mov = {codEmpresa}\r\n                                                            AND TIPO_MOV = 2", 120, CommandType.Text);

            var dtReceitas = db.GetDataTable(strQuery, false);

            // One product per row, tagged with the movement's document number. The join makes that
            // number equal to ID_Rec, which is what lets each product find its Receita below.
            var produtos = dtReceitas.Rows.Cast<DataRow>().Select(p => new ProdutoSngpcDesk
            {
                IdReceita = Convert.ToInt32(p["NumDocumento_Mov"]),
                CodProduto = Convert.ToInt32(p["CodProd_Mov"]),
                LoteProduto = p["Lote_Mov"]?.ToString() ?? "",
                NomeProduto = p["DescricaoProduto"]?.ToString() ?? "",
                QtdeProduto = Convert.ToInt32(p["Quantidade_Mov"]),
                RegMs = p["NumRegistroMs_Mov"].ToString()
            }).ToList();

            var receitas = new List<Receita>();

            foreach (DataRow mov in dtReceitas.AsEnumerable())
            {
                // A Receita is built from every row, so a prescription with three movements is
                // built three times. The seller falls back to 0 when null. Confirmada is true only
                // when Confirm_Rec is 1, and ReceitaEnviada only when EnvioIMS is "S".
                var r = new Receita
                {
                    IdPrevenda = mov["NumPrevenda"].ToString(),
                    TipoSexo = (TipoSexo)mov["SexoPac_Rec"],
                    DataReceita = Convert.ToDateTime(mov["Data_Rec"]),
                    DataMov = Convert.ToDateTime(mov["Data_mov"]),
                    IdReceita = Convert.ToInt32(mov["ID_Rec"]),
                    NomeComprador = mov["Nome"]?.ToString() ?? "",
                    NomePasciente = mov["NomePac_Rec"]?.ToString() ?? "",
                    IdVendedor = Convert.ToInt32(mov["CodVendedor_Rec"] == DBNull.Value ? 0 : mov["CodVendedor_Rec"]),
                    NomeVendedor = mov["NomeVendedor"]?.ToString() ?? "",
                    NumeroReceita = mov["Numero_Rec"]?.ToString() ?? "",
                    Prescritor = mov["Nome_Presc"]?.ToString() ?? "",
                    Confirmada = Convert.ToBoolean(mov["Confirm_Rec"].ToInt32() == 1 ? true : false),
                    ReceitaEnviada = Convert.ToBoolean(mov["EnvioIMS"].ToString() == "S" ? true : false),
                    TipoReceita = (TipoReceita)mov["Tipo_Rec"]
                };

                receitas.Add(r);
            }

            // Keeps the first Receita per id, so the pre-sale and seller fields come from the
            // first row returned for it. Rows for ids 7, 7 and 9 reduce to 7 and 9.
            receitas = receitas.GroupBy(x => x.IdReceita).Select(x => x.First()).ToList();

            foreach (ProdutoSngpcDesk prod in produtos)
            {
                // Rows for id 7 with products A and B give one Receita 7 holding A and B. After
                // grouping each id appears once. Both lists come from the same rows, so the lookup
                // never returns null.
                receitas.FindLast(x => x.IdReceita == prod.IdReceita).Produtos.Add(prod);
            }

            // The result lists the grouped prescriptions in the order their first rows appeared.
            receitasTotais.AddRange(receitas);

            return receitasTotais;
        }
        #endregion
    }
}
