/*
 * Loads current promotions by store and product into offer objects, then writes edits or removals
 * back to the promotion tables and records an audit entry for each changed field. GetOfertas
 * builds one object per query row and copies the loaded price, quantity and dates into the
 * Antigo/Antiga properties. GravarOfertar compares the current Preco and PromocaoMultipla values
 * with those copies to decide which rows to delete, insert or update. Quantities above one go to
 * ProdPromocaoMult. A quantity of one is written to ProdPreco, and zero or less clears the
 * promotion there. DeletarOfertas and GravarOfertar each send their statements in one call with
 * PDV replication, then hand their audit list to AlteracoesProd.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// One offer for a store and product: the zone, line and manufacturer it belongs to, its
    /// current price and promotion values, and the values as first read from the database.
    /// </summary>
    public class ProdGerenciadorOferta
    {
        
        public ProdGerenciadorOferta()
        {
            Modificado = false;
        }
        public ZonaPreco Zona { get; set; }

        /// <summary>
        /// These Full properties put a zero-padded code before the description, e.g. CodZona 12
        /// gives "0012 | " followed by Descricao. Each one dereferences its object, so it throws
        /// NullReferenceException while that object is unset.
        /// </summary>
        public string ZonaFull
        {
            get { return Zona.CodZona.ToString().PadLeft(4, '0') + " | " + Zona.Descricao; }
        }

        public ProdFabricante Fabricante { get; set; }

        /// <summary>
        /// Same pattern with a six-digit code, e.g. CodFabricante 45 becomes "000045".
        /// </summary>
        public string FabricanteFull
        {
            get { return Fabricante.CodFabricante.ToString().PadLeft(6, '0') + " | "+Fabricante.NomeFantasia; }
        }

        public ProdLinha Linha { get; set; }

        public string LinhaFull
        {
            get { return Linha.CodLinha.ToString().PadLeft(6, '0') + " | " + Linha.Descricao; }
        }


        public Geral.EmpresaNf Loja { get; set; }

        public string LojaFull
        {
            get { return Loja.CodEmpresa.ToString().PadLeft(4, '0') + " | " + Loja.RazaoSocial; }
        }

        public ProdPreco Preco { get; set; }

        public Produto Produto { get; set; }

        /// <summary>
        /// Eight-digit code, e.g. 123 becomes "Código: 00000123 | Descrição: ..."; GravarOfertar
        /// puts this text into its validation messages.
        /// </summary>
        public string ProdutoFull
        {
            get { return "Código: " + this.Produto.CodProduto.ToString().PadLeft(8, '0') + " | Descrição: " + this.Produto.DescricaoProduto; }
        }

        /// <summary>
        /// GravarOfertar validates and writes the dates from this object but takes price and
        /// quantity from Preco, so date edits belong here and price or quantity edits on Preco.
        /// </summary>
        public ProdPromocaoMult PromocaoMultipla { get; set; }

        /// <summary>
        /// Starts false in the constructor; GravarOfertar validates and saves only offers whose
        /// flag is true, so whatever edits an offer must set it.
        /// </summary>
        public bool Modificado { get; set; }
        /// <summary>
        /// This and the Antiga properties keep what GetOfertas read; GravarOfertar compares them
        /// with the current values to choose the rows to touch and the audit entries to write.
        /// </summary>
        public decimal ValorPromocionalAntigo { get; set; }

        /// <summary>
        /// Regular price for the whole promotional quantity, e.g. PrecoVenda 2.50 times
        /// PPromMultiplo 3 gives 7.50.
        /// </summary>
        public decimal ValorTotalQuantidadeSemPromocao { get => (Preco.PrecoVenda * Preco.PPromMultiplo).ToDecimal(); }
        public DateTime DataPromocionalAntiga { get; set; }
        public DateTime DataInicioPromocionalAntiga { get; set; }
        public int QuantidadePromocionalAntiga { get; set; }
        /// <summary>
        /// PrecoPromocao covers the whole quantity, so 6.00 for 3 units gives 2.00 per unit; a
        /// quantity of zero or less returns PrecoPromocao as is instead of dividing by it.
        /// </summary>
        public decimal ValorUnitarioPromocional { get => (Preco.PPromMultiplo > 0 ? Preco.PrecoPromocao / Preco.PPromMultiplo : Preco.PrecoPromocao).ToDecimal(); }

        /// <summary>
        /// Per-unit saving in money, e.g. 2.50 regular minus 2.00 promotional gives 0.50.
        /// </summary>
        public decimal DescontoOferecidoUnidadeReal { get => Preco.PrecoVenda.ToDecimal() - ValorUnitarioPromocional; }

        /// <summary>
        /// 100 minus the promotional unit price as a percentage of PrecoVenda: 2.00 * 100 / 2.50 =
        /// 80, 80 - 100 = -20, times -1 gives 20.
        /// </summary>
        public decimal DescontoOferecidoUnidadePercentual { get => ((ValorUnitarioPromocional * 100).ToDecimal() / Preco.PrecoVenda.ToDecimal() - 100) * -1; }

        /// <summary>
        /// GravarOfertar reads this with a changed quantity: only when it is set does the save
        /// delete the row under the old quantity and log a quantity change.
        /// </summary>
        public bool Editado { get; set; }

        public bool Selecionado { get; set; }


        /// <summary>
        /// Unions the multi-unit promotions in DETNEW..ProdPromocaoMult, each joined to that
        /// store's price row, with the SoldarenNew..ProdPreco rows whose promotional price and
        /// quantity are both positive. It then adds product, store, zone, line and manufacturer
        /// names. UNION drops rows that match in every column. Ordering by store, product,
        /// description and quantity keeps each product's quantities on consecutive rows.
        /// </summary>
        public static List<ProdGerenciadorOferta> GetOfertas()
        {
            StringBuilder parameters = new StringBuilder();
            parameters.Append(@"SELECT ZP.CodZona, ZP.Descricao,  Pro.CodEmpresa, emp.RazaoSocial, Prod.CodProduto, Prod.DescricaoProduto,  Pro.PrecoPromocao, Pro.PPromMultiplo, Pro.DataValPromocao,pro.PrecoCusto, pro.PrecoVenda,PPL.CodLinha, PPL.Descricao as DescricaoLinha, PF.CodFabricante, PF.NomeFantasia, DataInicioPromocao
                            FROM ((SELECT PM.CodEmpresa, PM.CodProduto, PM.PrecoPromocao, PM.PPromMultiplo,PM.DataValPromocao, PRE.PrecoCusto AS PrecoCusto, PRE.PrecoVenda AS PrecoVenda, PM.DataInicioPromocao FROM DETNEW..ProdPromocaoMult AS PM 
                            INNER JOIN DETNEW..ProdPreco PRE ON PRE.CodEmpresa = PM.CodEmpresa AND PM.CodProduto = PRE.CodProduto) 
                            UNION (SELECT PP.Codempresa, PP.CodProduto, PP.PrecoPromocao, PP.PPromMultiplo, PP.DataValPromocao, PP.PrecoCusto AS PrecoCusto, PP.PrecoVenda as PrecoVenda, PP.DataInicioPromocao FROM SoldarenNew..ProdPreco AS PP 
                            WHERE PP.PPromMultiplo > 0 AND PP.PrecoPromocao > 0)) AS Pro 
                            INNER JOIN SoldarenNew..Produto Prod ON Pro.CodProduto = Prod.CodProduto 
                            INNER JOIN DETNEW..EmpresaNf EMP ON EMP.CodEmpresa = Pro.CodEmpresa 
                            INNER JOIN DETNEW..ZonaPreco ZP ON ZP.CodZona = EMP.CodZona
                            INNER JOIN DETNEW..ProdLinha PPL ON PPL.CodLinha = PROD.CodLinha
                            INNER JOIN DETNEW..ProdFabricante PF ON PF.CodFabricante = PROD.CodFabricante
                            ORDER BY Pro.CodEmpresa, Pro.CodProduto, Prod.DescricaoProduto, PPromMultiplo ASC ");
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = parameters.ToString();
            DataTable oDataTable = DAL.GetDataTable(dbCommand);
            // The promotional price, quantity and dates are stored twice: once in Preco and
            // PromocaoMultipla and once in the Antigo/Antiga properties. A NULL DataValPromocao or
            // DataInicioPromocao becomes 1990-01-01 in every copy, so an untouched offer still
            // compares equal to what was loaded.
            return oDataTable.Rows.Cast<DataRow>().Select(dr => new ProdGerenciadorOferta() { ValorPromocionalAntigo = Extension.ToDecimal(dr["PrecoPromocao"]), 
                DataPromocionalAntiga =  Convert.ToDateTime(dr["DataValPromocao"] != DBNull.Value? Convert.ToDateTime(dr["DataValPromocao"]): Convert.ToDateTime("1990-01-01")),
                DataInicioPromocionalAntiga = Convert.ToDateTime(dr["DataInicioPromocao"] != DBNull.Value ? Convert.ToDateTime(dr["DataInicioPromocao"]) : Convert.ToDateTime("1990-01-01")),
                QuantidadePromocionalAntiga = Extension.ToInt32(dr["PPromMultiplo"]),
                Loja = new Geral.EmpresaNf()
                {
                    CodEmpresa = Extension.ToInt32(dr["CodEmpresa"]),
                    RazaoSocial = dr["RazaoSocial"].ToString(),
                    CodZona = Extension.ToInt32(dr["CodZona"])
                },
                Fabricante = new ProdFabricante
                {
                    CodFabricante = Extension.ToInt32(dr["CodFabricante"]),
                    NomeFantasia = dr["NomeFantasia"].ToString()
                },
                Linha = new ProdLinha
                {
                    CodLinha = Extension.ToInt32(dr["CodLinha"]),
                    Descricao = dr["DescricaoLinha"].ToString()
                },
                Preco = new ProdPreco()
                {
                    CodProduto = Extension.ToInt32(dr["CodProduto"]),
                    CodEmpresa = Extension.ToInt32(dr["CodEmpresa"]),
                    CodZonaPreco = Extension.ToInt32(dr["CodZona"]),
                    PrecoVenda = dr["PrecoVenda"].ToFloat(),
                    PrecoCusto = dr["PrecoCusto"].ToFloat(),
                    PrecoPromocao = Extension.ToFloat(dr["PrecoPromocao"]),
                    PPromMultiplo = Extension.ToInt32(dr["PPromMultiplo"]),
                    DataValPromocao = Convert.ToDateTime(dr["DataValPromocao"] != DBNull.Value? Convert.ToDateTime(dr["DataValPromocao"]): Convert.ToDateTime("1990-01-01")),
                    DataInicioPromocao = Convert.ToDateTime(dr["DataInicioPromocao"] != DBNull.Value ? Convert.ToDateTime(dr["DataInicioPromocao"]) : Convert.ToDateTime("1990-01-01"))
                },
                Produto = new Produto()
                {
                    CodProduto = Extension.ToInt32(dr["CodProduto"]),
                    DescricaoProduto = dr["DescricaoProduto"].ToString()
                },
                Zona = new ZonaPreco()
                {
                    CodZona = Extension.ToInt32(dr["CodZona"]),
                    Descricao = dr["Descricao"].ToString()
                },
                PromocaoMultipla = new ProdPromocaoMult()
                {
                    CodEmpresa = Extension.ToInt32(dr["CodEmpresa"]),
                    CodProduto = Extension.ToInt64(dr["CodProduto"]),
                    PrecoPromocao = Extension.ToFloat(dr["PrecoPromocao"]),
                    PPromMultiplo = Extension.ToInt32(dr["PPromMultiplo"]),
                    DataValPromocao = Convert.ToDateTime(dr["DataValPromocao"] != DBNull.Value? Convert.ToDateTime(dr["DataValPromocao"]): Convert.ToDateTime("1990-01-01")),
                    DataInicioPromocao = Convert.ToDateTime(dr["DataInicioPromocao"] != DBNull.Value? Convert.ToDateTime(dr["DataInicioPromocao"]): Convert.ToDateTime("1990-01-01"))
                }
            }).ToList();
        }

        /// <summary>
        /// Removes each offer's promotion at the quantity it was loaded with. The ProdPreco reset
        /// matches on PPromMultiplo too, so a ProdPreco promotion with a different quantity stays
        /// in place.
        /// </summary>
        public static void DeletarOfertas(List<ProdGerenciadorOferta> listaOfertas)
        {
            StringBuilder SQLQuery = new StringBuilder();
            List<AlteracoesProd> listaAltFinal = new List<AlteracoesProd>();
            foreach(ProdGerenciadorOferta oferta in listaOfertas)
            {
                // Example: store 5, product 1200 loaded with quantity 3 deletes the
                // ProdPromocaoMult row for 5, 1200 and 3, and zeroes ProdPreco only if its
                // PPromMultiplo is also 3.
                SQLQuery.Append(string.Format(@"DELETE FROM DETNEW..ProdPromocaoMult WHERE CodEmpresa = {0} AND CodProduto = {1} AND PPromMultiplo= {2};",
                    oferta.Preco.CodEmpresa, oferta.Preco.CodProduto, oferta.QuantidadePromocionalAntiga));
                SQLQuery.Append(string.Format(@"UPDATE DETNEW..ProdPreco SET PrecoPromocao = {0}, PPromMultiplo = {1}, DataValPromocao = NULL WHERE CodEmpresa= {2} AND CodProduto= {3} AND PPromMultiplo= {4};",
                    0, 0, oferta.Preco.CodEmpresa, oferta.Preco.CodProduto, oferta.QuantidadePromocionalAntiga));
            }

            // Every statement goes out as one semicolon-separated command text; if this call
            // throws, the audit list is never passed on.
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQLQuery.ToString(), 120, CommandType.Text), tipoReplicacao: eTipoReplicacao.Pdv, tiposReplicacao: null, throwException: true);
            AlteracoesProd.GravarListaAlteracoes(listaAltFinal);
        }

        /// <summary>
        /// Validates, then saves every offer flagged Modificado, returning messages through
        /// validacao. Nothing is written while validacao holds any text, including text the caller
        /// passed in.
        /// </summary>
        public static void GravarOfertar(List<ProdGerenciadorOferta> listaOfertas, Geral.Usuario usuario, ref string validacao)
        {
            // A deferred query, enumerated again by the save loop, so Modificado flags must not
            // change between the two passes.
            var ofertasEditadas = listaOfertas.Where(oferta => oferta.Modificado);
            foreach(ProdGerenciadorOferta oferta in ofertasEditadas)
            {
                // Each failing rule appends its own line, so one offer can add several messages. A
                // PrecoPromocao of zero is checked only for sign. The date rules read
                // PromocaoMultipla and pass when a date is null, because a lifted comparison with
                // null is false. Example: price 6.00 with quantity 0 fails the quantity rule.
                if(oferta.Preco.PrecoPromocao < 0)
                    validacao += string.Format("{0}O produto {1} | Loja: {2} está com o preço promocional negativo.", Environment.NewLine, oferta.ProdutoFull, oferta.Preco.CodEmpresa);
                if(oferta.Preco.PrecoPromocao > 0 & oferta.Preco.PPromMultiplo <= 0)
                    validacao += string.Format("{0}O produto {1} | Loja: {2} está com o quantidade promocional inválida.", Environment.NewLine, oferta.ProdutoFull, oferta.Preco.CodEmpresa);
                if (oferta.Preco.PrecoPromocao > 0 & oferta.PromocaoMultipla.DataValPromocao < Extension.ToDate(DateTime.Now))
                    validacao += string.Format("{0}O produto {1} | Loja: {2} está com a data de validade da promoção inválida.", Environment.NewLine, oferta.ProdutoFull, oferta.Preco.CodEmpresa);
                if (oferta.Preco.PrecoPromocao > 0 & oferta.PromocaoMultipla.DataValPromocao < oferta.PromocaoMultipla.DataInicioPromocao)
                    validacao += string.Format("{0}O produto {1} | Loja: {2} está com a data de validade menor que data inicial da promoção.", Environment.NewLine, oferta.ProdutoFull, oferta.Preco.CodEmpresa);
            }
            if (validacao.Length > 0)
                return;

            StringBuilder SQLQuery = new StringBuilder();
            List<IDbCommand> comandos = new List<IDbCommand>();
            List<AlteracoesProd> listaAltFinal = new List<AlteracoesProd>();
            // Commands for all offers are collected here and run only after the loop, so a
            // validation failure or an exception while building them writes nothing.
            foreach (ProdGerenciadorOferta oferta in ofertasEditadas)
            {
                // Example: an offer loaded at 3 and edited to 5 with Editado set loses its row
                // under 3 here. The following reset touches ProdPreco only if it held 3, and the
                // branch after that inserts the row under 5.
                if(!(oferta.QuantidadePromocionalAntiga == oferta.Preco.PPromMultiplo) & oferta.Editado)
                {
                    comandos.Add(DbHelper.CriarComando(string.Format(@"DELETE FROM DETNEW..ProdPromocaoMult WHERE CodEmpresa = {0} AND CodProduto = {1} AND PPromMultiplo= {2};",
                    oferta.Preco.CodEmpresa, oferta.Preco.CodProduto, oferta.QuantidadePromocionalAntiga), 120, CommandType.Text));
                }
                // A changed quantity that is still positive also clears the ProdPreco promotion
                // when that row holds the old quantity.
                // The branch below then writes the offer to whichever place matches the new
                // quantity.
                if (!(oferta.QuantidadePromocionalAntiga == oferta.Preco.PPromMultiplo) & oferta.Editado & oferta.Preco.PPromMultiplo > 0)
                {
                    comandos.Add(DbHelper.CriarComando(string.Format(@"UPDATE DETNEW..ProdPreco SET PrecoPromocao = {0}, PPromMultiplo = {1}, DataValPromocao = NULL, DataInicioPromocao= '{2}' WHERE CodEmpresa= {3} AND CodProduto= {4} AND PPromMultiplo= {5};",
                        0, 0, oferta.PromocaoMultipla.DataInicioPromocao?.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), oferta.Preco.CodEmpresa, oferta.Preco.CodProduto, oferta.QuantidadePromocionalAntiga), 120, CommandType.Text));
                }
                // Quantities above one are saved as a delete followed by an insert, so the save
                // works whether or not a row already exists for that store, product and quantity.
                // Without Editado, the delete targets the new quantity itself, which replaces a
                // row stored earlier under it.
                if (oferta.Preco.PPromMultiplo > 1)
                {
                    comandos.Add(DbHelper.CriarComando(string.Format(@"DELETE FROM DETNEW..ProdPromocaoMult WHERE CodEmpresa = {0} AND CodProduto = {1} AND PPromMultiplo= {2};", oferta.Preco.CodEmpresa,
                    oferta.Preco.CodProduto, oferta.Editado? oferta.QuantidadePromocionalAntiga : oferta.Preco.PPromMultiplo), 120, CommandType.Text));
                    // Dates are formatted as yyyyMMdd HH:mm:ss with the invariant culture so the
                    // text does not depend on the machine's regional settings; the price goes
                    // through FormatarPrecoSQL.
                    comandos.Add(DbHelper.CriarComando(string.Format(@"INSERT INTO DETNEW..[ProdPromocaoMult] ([CodEmpresa], [CodProduto], [PrecoPromocao], [PPromMultiplo], [DataValPromocao], [DataInicioPromocao]) VALUES ({0}, {1}, {2}, {3}, '{4}', '{5}');",
                        oferta.Preco.CodEmpresa, oferta.Preco.CodProduto, Geral.Geral.FormatarPrecoSQL(oferta.Preco.PrecoPromocao), oferta.Preco.PPromMultiplo, oferta.PromocaoMultipla.DataValPromocao?.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), 
                        oferta.PromocaoMultipla.DataInicioPromocao?.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)), 120, CommandType.Text));
                }
                else
                {
                    // A quantity of zero or less clears the store's ProdPreco promotion whatever
                    // quantity it held; exactly one writes price, dates and quantity onto that
                    // row. Example: an offer edited from 3 to 1 loses its ProdPromocaoMult row,
                    // then ProdPreco gets the new price at quantity 1.
                    comandos.Add((oferta.Preco.PPromMultiplo <= 0 ? DbHelper.CriarComando(string.Format(@"UPDATE DETNEW..ProdPreco SET PrecoPromocao = {0}, PPromMultiplo = {1}, DataValPromocao = NULL, DataInicioPromocao= '{2}' WHERE CodEmpresa= {3} AND CodProduto= {4};",
                        0, 0, oferta.PromocaoMultipla.DataInicioPromocao?.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), oferta.Preco.CodEmpresa, oferta.Preco.CodProduto), 120, CommandType.Text) :
                        DbHelper.CriarComando(string.Format(@"UPDATE DETNEW..ProdPreco SET PrecoPromocao = {0}, DataValPromocao='{1}', PPromMultiplo={2}, DataInicioPromocao= '{3}' WHERE CodEmpresa= {4} AND CodProduto= {5};",
                        Geral.Geral.FormatarPrecoSQL(oferta.Preco.PrecoPromocao), oferta.PromocaoMultipla.DataValPromocao?.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), oferta.Preco.PPromMultiplo, oferta.PromocaoMultipla.DataInicioPromocao?.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), oferta.Preco.CodEmpresa, oferta.Preco.CodProduto),
                        120, CommandType.Text)));
                }
                // The comparison uses the SQL-formatted text, so float differences that format the
                // same are not logged; both logged values use that format.
                if (Geral.Geral.FormatarPrecoSQL(oferta.Preco.PrecoPromocao) != Geral.Geral.FormatarPrecoSQL(oferta.ValorPromocionalAntigo))
                {
                    AlteracoesProd alteracaoProd = new AlteracoesProd
                    {
                        CodZona = oferta.Preco.CodZonaPreco,
                        CodProduto = oferta.Preco.CodProduto,
                        DescricaoProduto = oferta.Produto.DescricaoProduto,
                        CodEmpresa = oferta.Preco.CodEmpresa,
                        DescCampo = "PrecoPromocao",
                        ValorAntigo = Geral.Geral.FormatarPrecoSQL(oferta.ValorPromocionalAntigo),
                        ValorNovo = Geral.Geral.FormatarPrecoSQL(oferta.Preco.PrecoPromocao),
                        UsuarioAlt = usuario.Login
                    };

                    listaAltFinal.Add(alteracaoProd);
                }
                // Logged under the same condition as the old-quantity delete, so a quantity change
                // without Editado leaves no audit entry.
                if (!(oferta.QuantidadePromocionalAntiga == oferta.Preco.PPromMultiplo) & oferta.Editado)
                {
                    AlteracoesProd alteracaoProd = new AlteracoesProd
                    {
                        CodZona = oferta.Preco.CodZonaPreco,
                        CodProduto = oferta.Preco.CodProduto,
                        DescricaoProduto = oferta.Produto.DescricaoProduto,
                        CodEmpresa = oferta.Preco.CodEmpresa,
                        DescCampo = "QuantidadePromocional",
                        ValorAntigo = oferta.QuantidadePromocionalAntiga.ToString(),
                        ValorNovo = oferta.Preco.PPromMultiplo.ToString(),
                        UsuarioAlt = usuario.Login
                    };

                    listaAltFinal.Add(alteracaoProd);
                }
                // DataValPromocao is nullable, so clearing it always counts as a change and leaves
                // ValorNovo unset. Dates compare including time but are logged as short dates.
                if (!(oferta.PromocaoMultipla.DataValPromocao == oferta.DataPromocionalAntiga))
                {

                    AlteracoesProd alteracaoProd = new AlteracoesProd
                    {
                        CodZona = oferta.Preco.CodZonaPreco,
                        CodProduto = oferta.Preco.CodProduto,
                        DescricaoProduto = oferta.Produto.DescricaoProduto,
                        CodEmpresa = oferta.Preco.CodEmpresa,
                        DescCampo = "DataValPromocao",
                        ValorAntigo = oferta.DataPromocionalAntiga.ToShortDateString(),
                        UsuarioAlt = usuario.Login
                    };

                    if (oferta.PromocaoMultipla.DataValPromocao != null)
                        alteracaoProd.ValorNovo = oferta.PromocaoMultipla.DataValPromocao.Value.ToShortDateString();

                    listaAltFinal.Add(alteracaoProd);
                }
                // Same rule for the start date: a null new value is logged with no ValorNovo.
                if (!(oferta.PromocaoMultipla.DataInicioPromocao == oferta.DataInicioPromocionalAntiga))
                {

                    AlteracoesProd alteracaoProd = new AlteracoesProd
                    {
                        CodZona = oferta.Preco.CodZonaPreco,
                        CodProduto = oferta.Preco.CodProduto,
                        DescricaoProduto = oferta.Produto.DescricaoProduto,
                        CodEmpresa = oferta.Preco.CodEmpresa,
                        DescCampo = "DataInicioPromocao",
                        ValorAntigo = oferta.DataInicioPromocionalAntiga.ToShortDateString(),
                        UsuarioAlt = usuario.Login
                    };

                    if (oferta.PromocaoMultipla.DataInicioPromocao != null)
                        alteracaoProd.ValorNovo = oferta.PromocaoMultipla.DataInicioPromocao.Value.ToShortDateString();

                    listaAltFinal.Add(alteracaoProd);
                }
            }
            DbHelper dbHelper = new DbHelper();
            // If this call throws, the audit entries gathered above are not saved.
            dbHelper.ExecuteNonQueryListaComandos(comandos, tipoReplicacao: eTipoReplicacao.Pdv, tiposReplicacao: null, throwException: true);
            AlteracoesProd.GravarListaAlteracoes(listaAltFinal);
        }
    }
}
