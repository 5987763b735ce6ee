/*
 * Reads app-originated pre-sale orders from the MobiPharma database, joined with product and city
 * data from detnew. For each order line with no store assigned, it geocodes the delivery postcode
 * through an HTTP geocoding service and picks the nearest store by great-circle distance. Other
 * methods read stock, delivery addresses and delivery statuses, reassign an order to a store
 * across four tables, insert delivery-status rows depending on the calling screen, and copy an
 * order's rows through DbHelper. Raw SQL goes through DAL and CommandSql; entity lists go through
 * DbHelper with a replication mode and an array of company codes. The attributed entity classes
 * map the MobiPharma tables for DbHelper, and the JSON classes mirror the geocoding response.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using Newtonsoft.Json;
using PBM;
using System;
using System.Collections.Generic;
using System.Data;
using System.Device.Location;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;

namespace EvveTia.Classes.App
{
    /// <summary>
    /// Stateless apart from UrlGeocode; each method opens its own helpers and builds SQL by
    /// formatting values into the text.
    /// </summary>
    public static class Pedidos
    {
        /// <summary>Geocoding service address: appSettings "App.GeocodeUrl".</summary>
        public static string UrlGeocode { get; set; } = System.Configuration.ConfigurationManager.AppSettings["App.GeocodeUrl"] ?? "https://maps.googleapis.com/maps/api/geocode/json";

        /// <summary>
        /// Returns one entry per barcode: the main barcode from produto plus each extra from
        /// ProdCodBarra. Because of UNION ALL, a product appears once per barcode and duplicates
        /// are kept.
        /// </summary>
        public static List<CodBarras> getCodBarras()
        {
            DataBaseHelper dBH = new DataBaseHelper();
            string cmd = @"select codproduto, codbarra as Barras from detnew..produto
                            union all 
                           select codproduto, CodBarra from detnew..ProdCodBarra";
            var dadosSql = DAL.GetDataTable(CommandSql.Select(cmd));

            // Field<int> throws on a DBNull codproduto. The name "CodProduto" still resolves
            // because DataTable column lookup falls back to a case-insensitive match.
            return dadosSql
                     .AsEnumerable()
                     .Select(x => new CodBarras
                     {
                         Barras = x.Field<string>("Barras"),
                         CodProudto = x.Field<int>("CodProduto")

                     })
                     .ToList();
        }

        /// <summary>
        /// Geocodes a postcode and returns a single-entry dictionary whose key is the latitude and
        /// whose value is the longitude. It is empty when no location is found; otherwise it keeps
        /// exactly one entry, which callers read with ElementAt(0).
        /// </summary>
        public static Dictionary<double, double> ConverterLocalizacao(string Cep)
        {

            // Starts as an empty object rather than null. On a non-success status it stays empty,
            // its Results is null, and the check below returns an empty dictionary.
            RetConsultaApiGeoGoogle ret = new RetConsultaApiGeoGoogle();
            // The postcode is appended unescaped, so an 8-digit value such as "01310100" is sent
            // as-is in the address parameter.
            string baseUrl = UrlGeocode + "?address="+Cep+"&key=YOUR_GOOGLE_API_KEY";
            var client = new HttpClient();
            // GetAsync below receives the same absolute URL, so BaseAddress does not change the
            // request.
            client.BaseAddress = new Uri(baseUrl);
            client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));


            // Blocks the calling thread until the response arrives; transport errors surface as an
            // AggregateException from .Result.
            var res = client.GetAsync(baseUrl).Result;
            if (res.IsSuccessStatusCode)
            {
                // ReadAsAsync deserializes the JSON body through the attributes on
                // RetConsultaApiGeoGoogle.
                ret = res.Content.ReadAsAsync<RetConsultaApiGeoGoogle>().Result;
            }

            // Covers a null body, a missing results array and a response with zero results, such
            // as a postcode the service cannot place.
            if (ret == null || ret.Results == null || ret.Results.Count == 0)
                return new Dictionary<double, double>();
            // Only the first, best-ranked result is used. A result without geometry would throw
            // here.
            var loc = ret.Results[0].Geometry.Location;
            // Latitude is the key and longitude the value; callers read the pair with
            // ElementAt(0).Key and .Value.
            var location = new Dictionary<double, double> {
              { loc.Lat,loc.Lng},
            };
         

            return location;

        }
        /// <summary>
        /// Returns the store with code below 99 that is nearest to the given point. It throws
        /// InvalidOperationException from Min when no store has both coordinates non-zero.
        /// </summary>
        public static Empresa LocalizacaoEmp(double latitudeAtual,double logituteAtual)
        {

            GeoCoordinate locAtual = new GeoCoordinate(latitudeAtual, logituteAtual);
            DataTable dados = new DataTable();
            string cmd = @"select CodEmpresa,Latitude,Longitude from detnew..Empresanf where CodEmpresa < 99";
            dados = DAL.GetDataTable(CommandSql.Select(cmd));

            // The distance is computed for every store before filtering, in kilometres, through
            // CalcularDistancia.
            var verifica = dados
                     .AsEnumerable()
                     .Select(row => new Empresa
                     {
                         CodEmpresa = row.Field<int>("CodEmpresa"),
                         Latitude = row.Field<double>("Latitude"),
                         Longitude = row.Field<double>("Longitude"),
                         Distancia = CalcularDistancia(locAtual, row.Field<double>("Latitude"), row.Field<double>("Longitude"))

                     })
                     .ToList();

            // Required: CalcularDistancia returns 0 for a store with missing coordinates, and
            // without this filter such a store would win the minimum.
            var query = verifica.Where(x => x.Latitude != 0  && x.Longitude!=0);

            var ListEmpValidas = query.ToList();

            // Example: stores at 3.2 km and 7.5 km give minDist 3.2.
            var minDist = ListEmpValidas.Min(y => y.Distancia);

            // On a tie, the first store in query order is returned.
            var LocalidadeMaisProx = ListEmpValidas.FirstOrDefault(x => x.Distancia == minDist);

            return LocalidadeMaisProx;

        }

        /// <summary>
        /// Returns the distance in kilometres, or 0 when either point has latitude or longitude
        /// exactly 0, which the code treats as unknown. Example: GetDistanceTo returns 2500 m,
        /// giving 2.5.
        /// </summary>
        public static double CalcularDistancia(GeoCoordinate locAtual,double latitude,double longitude)
        {

            // GeoCoordinate throws ArgumentOutOfRangeException for a latitude outside −90..90 or a
            // longitude outside −180..180. This happens before the zero check runs.
            GeoCoordinate locRecebida = new GeoCoordinate(latitude, longitude);
            double Distancia= 0.00;
            if (latitude != 0 && longitude != 0 && locAtual.Latitude !=0 && locAtual.Longitude != 0)
            {
                // A zero-metre distance, meaning the same point, yields 0.00 here as well.
                Distancia = locAtual.GetDistanceTo(locRecebida) > 0 ? (locAtual.GetDistanceTo(locRecebida)/ 1000) : 0.00;
            }

            return Distancia;

        }

        /// <summary>
        /// Builds one Pedido per distinct order-item row for headers with Status 'A'. When the
        /// header has no CodEmpresa, it fills Loja with the nearest store found from the delivery
        /// postcode.
        /// </summary>
        public static List<Pedido> getPedido()
        {
            // The reader below reads columns by ordinal 0..17, so any change to this select list's
            // order or count must be matched in the mapping.
            string cmd = @"select distinct
                        itens.NumPreVenda as Pedido,
		                cab.DataVenda as Datahora,
		                itens.CodProduto,
		                produto.DescricaoProduto,
		                itens.Quantidade as Qtdade,
		                itens.Preco as PrecoUnitario,
		                itens.TotalItem as TotalProd,
		                cab.Status,
		                pessoa.nome as Cliente,
		                pessoa.TelCelular as Contato,
	                    pag.Descricao as FormaPag,
                        cab.CodEmpresa,
						ent.CEP,
						ent.Endereco,
						ent.Bairro,
						cidades.Nome,
                        ent.CodCidade,
                        cab.Troco
				
                from MobiPharma..PreVendaItens itens
                inner join MobiPharma..PreVendaCab as cab on cab.NumPreVenda = itens.NumPreVenda
				inner join MobiPharma..PreVendaEnderecoEntrega as Ent on ent.NumPreVenda =  itens.NumPreVenda
				left join detnew..Cidades as cidades on cidades.CodMunicipio = ent.CodCidade
                inner join MobiPharma..pessoa as pessoa on pessoa.CodPessoa = cab.CodPessoa
                inner join detnew..produto on produto.codproduto = itens.CodProduto
                inner join MobiPharma..FormaPagto as pag on pag.CodFormaPagto = cab.CodFormaPagto
                where CAB.Status = 'A'";
            List<Pedido> ped = new List<Pedido>();

            // The using block disposes the reader even if geocoding or a conversion throws
            // mid-loop.
            using (System.Data.IDataReader leitura = DAL.GetDataReader(CommandSql.Select(cmd)))
            {
            // Declared outside the loop and reused across rows. listEmp is only read when the
            // current row has no company, and it is reassigned on that same row.
            Dictionary<double, double> locEnterega = new Dictionary<double, double>();
            Empresa listEmp = new Empresa();


            while (leitura.Read())
            {
                // A DBNull company is read as 0, which selects the geocoding path.
                int codEmp = leitura.GetValue(11) == System.DBNull.Value ? 0 : System.Convert.ToInt32(leitura.GetValue(11));

                // The lookup runs per item row, so an order with several products geocodes the
                // same postcode once for each row.
                if (codEmp == 0)
                {
                    // Takes the first delivery-address row of the order. If there is none, for
                    // example because its city is missing from the inner join in
                    // getEnderecoEntrega, FirstOrDefault yields 0.
                    var cepConverter = getEnderecoEntrega(Convert.ToInt32(leitura.GetValue(0)))
                                                            .AsEnumerable()
                                                            .Select(x => x.Field<int>("CEP")).FirstOrDefault();

                    // Pads to 8 digits, e.g. 1310100 becomes "01310100", and 0 becomes "00000000".
                    locEnterega = ConverterLocalizacao(cepConverter.ToString("00000000")); //Convertendo CEP atraves do google api.
                    // With no geocoding result, an empty Empresa gives Loja 0. Otherwise the
                    // nearest store from LocalizacaoEmp is used.
                    listEmp = locEnterega.Count == 0 ? new Empresa() : LocalizacaoEmp(locEnterega.ElementAt(0).Key, locEnterega.ElementAt(0).Value); //Convertendo as lat long Google em Empresa.
                }
               


                // Loja uses the geocoded store only when column 11 is 0. CEP is formatted to 8
                // digits the same way as the geocoding input.
                ped.Add(new Pedido
                {
                    NumPedido = Convert.ToInt32(leitura.GetValue(0)),
                    DataHora = Convert.ToDateTime(leitura.GetValue(1)),
                    CodProduto = Convert.ToInt32(leitura.GetValue(2)),
                    DescricaoProduto = Convert.ToString(leitura.GetValue(3)),
                    Qtdade = Convert.ToInt32(leitura.GetValue(4)),
                    PrecoUnitario = Convert.ToDecimal(leitura.GetValue(5)),
                    TotalProd = Convert.ToDecimal(leitura.GetValue(6)),
                    Status = Convert.ToString(leitura.GetValue(7)),
                    Cliente = Convert.ToString(leitura.GetValue(8)),
                    Contato = Convert.ToString(leitura.GetValue(9)),
                    FormaPag = Convert.ToString(leitura.GetValue(10)),
                    Loja = Convert.ToInt32(leitura.GetValue(11))==0? listEmp.CodEmpresa : Convert.ToInt32(leitura.GetValue(11)),
                    CEP = string.Format("{0:00000000}", leitura.GetValue(12)),
                    Endereco = Convert.ToString(leitura.GetValue(13)),
                    Bairro = Convert.ToString(leitura.GetValue(14)),
                    Cidade= Convert.ToString(leitura.GetValue(15)),
                    CodCidade= Convert.ToInt32(leitura.GetValue(16)),
                    Troco= Convert.ToDecimal(leitura.GetValue(17))
                });
            }
            }
            return ped;

        }

        /// <summary>
        /// Returns one row per company holding the product, with columns CodEmpresa and Estoque.
        /// </summary>
        public static DataTable getEstoque(int CodProduto)
        {
            DataTable dados = new DataTable();
            string cmd = string.Format(@"select CodEmpresa,Quantidade as Estoque from detnew..prodestoque where codproduto = {0}",CodProduto);

            dados = DAL.GetDataTable(CommandSql.Select(cmd));

            return dados;

        }

        /// <summary>
        /// Joins Cidades in MobiPharma, not detnew as getPedido does. An address whose CodCidade
        /// has no match there returns no row.
        /// </summary>
        public static DataTable getEnderecoEntrega(int NumPrevenda)
        {
            DataTable dados = new DataTable();
            string cmd = string.Format(@"select  NumPreVenda,
                                    Endereco,
					                Bairro,
					                Cidades.Nome as Cidade,
					                CEP
                        from MobiPharma..PreVendaEnderecoEntrega as entrega
                        inner join MobiPharma..Cidades on Cidades.CodCidade = entrega.CodCidade
                        where NumPreVenda ={0} ", NumPrevenda);
            dados = DAL.GetDataTable(CommandSql.Select(cmd));

            return dados;

        }

        /// <summary>
        /// Returns every status row recorded for the order, with its description, so an order with
        /// several status changes yields several rows.
        /// </summary>
        public static DataTable getStatusEntrega(int NumPrevenda)
        {
            DataTable dados = new DataTable();
            string cmd = string.Format(@"select NumPreVenda,
	                               ent.Descricao 
                            from MobiPharma..PreVendaStatusEntrega as entrega
                            inner join MobiPharma..EntregaStatus  as ent on ent.Codigo = entrega.CodStatus
                            where NumPreVenda = {0}", NumPrevenda);

            dados = DAL.GetDataTable(CommandSql.Select(cmd));

            return dados;

        }

        /// <summary>
        /// Moves an order to the given store by rewriting CodEmpresa in the header, item, address
        /// and status tables for that NumPreVenda.
        /// </summary>
        public static void AtualizarPedidoApp(int NumPedido, int CodEmpresa)
        {
            DataBaseHelper dBH = new DataBaseHelper();
            // Parameters are cleared first; the batch uses none, because the values are formatted
            // into the text.
            dBH.LimparParametros();

            StringBuilder SQL = new StringBuilder();
            // The trailing semicolons let the four updates go out as a single command text.
            SQL.AppendFormat("update MobiPharma..PreVendaCab set" + " CodEmpresa = {0} " + "where NumPreVenda = {1}; ", CodEmpresa, NumPedido);
            SQL.AppendFormat("update MobiPharma..PreVendaItens set" + " CodEmpresa = {0} " + "where NumPreVenda = {1};", CodEmpresa, NumPedido);
            SQL.AppendFormat("update MobiPharma..PreVendaEnderecoEntrega set" + " CodEmpresa = {0} " + "where NumPreVenda = {1}; ", CodEmpresa, NumPedido);
            SQL.AppendFormat("update MobiPharma..PreVendaStatusEntrega set" + " CodEmpresa = {0} " + "where NumPreVenda = {1}; ", CodEmpresa, NumPedido);

            // The company code array and eTipoReplicacao.Antes are passed to the helper together
            // with the batch.
            dBH.ExecuteNonQuery(SQL, eTipoReplicacao.Antes, new[] { CodEmpresa }, true, CommandType.Text);
        }


        /// <summary>
        /// Inserts one delivery-status row whose content depends on Par.Tela. The comparison is
        /// exact and case-sensitive, and a screen name matching no branch inserts nothing.
        /// </summary>
        public static void AtualizarStatusEntrega(Parametros Par)
        {
            DbHelper dBH = new DalviZa.Db.DbHelper();
            // Caso venha da tela de pedido app inserir o status na prevendastatusentrega
            if (Par.Tela == "frmPedidosApp")
            {
                List<PreVendaStatusEntrega> Entrega = new List<PreVendaStatusEntrega>();
                PreVendaStatusEntrega pStatus = new PreVendaStatusEntrega
                {
                    CodEmpresa = Par.CodEmpresa,
                    CodStatus = Par.Status,
                    Data = DateTime.Now,
                    Entregador = "",
                    NumPrevenda = Par.NumPrevendaMobi,
                    NumPreVendaSist = ""
                };
                Entrega.Add(pStatus);
                dBH.ExecuteNonQueryLista<PreVendaStatusEntrega>(Entrega, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Par.CodEmpresa }, true);
            }

            // Same row as the previous branch: no courier and an empty system pre-sale number.
            if(Par.Tela == "frmPedidosLojaAppConferencia")
            {
                List<PreVendaStatusEntrega> Entrega = new List<PreVendaStatusEntrega>();
                PreVendaStatusEntrega pStatus = new PreVendaStatusEntrega
                {
                    CodEmpresa = Par.CodEmpresa,
                    CodStatus = Par.Status,
                    Data = DateTime.Now,
                    Entregador = "",
                    NumPrevenda = Par.NumPrevendaMobi,
                    NumPreVendaSist = ""
                };
                Entrega.Add(pStatus);
                dBH.ExecuteNonQueryLista<PreVendaStatusEntrega>(Entrega, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Par.CodEmpresa }, true);
            }

            // Differs from the previous branches only by recording NumPrevendaSist as text.
            if (Par.Tela == "frmPedidosLojaAppGeraPrevenda")
            {
                List<PreVendaStatusEntrega> Entrega = new List<PreVendaStatusEntrega>();
                PreVendaStatusEntrega pStatus = new PreVendaStatusEntrega
                {
                    CodEmpresa = Par.CodEmpresa,
                    CodStatus = Par.Status,
                    Data = DateTime.Now,
                    Entregador = "",
                    NumPrevenda = Par.NumPrevendaMobi,
                    NumPreVendaSist = Par.NumPrevendaSist.ToString()
                };
                Entrega.Add(pStatus);
                dBH.ExecuteNonQueryLista<PreVendaStatusEntrega>(Entrega, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Par.CodEmpresa }, true);
            }

            // Caso venha da tela de entregas inserir o status com o entregador e a Prevenda sist.
            if (Par.Tela == "frmEntregas")
            {
                List<PreVendaStatusEntrega> Entrega = new List<PreVendaStatusEntrega>();
                // Finds the app order number from an existing status row that already carries this
                // system pre-sale number. That row is written by the frmPedidosLojaAppGeraPrevenda
                // branch.
                string cmdmobi = string.Format("select NumPreVenda from MobiPharma..PreVendaStatusEntrega where numprevendaSist  = {0}",Par.NumPrevendaSist);
                // Overwrites Par.NumPrevendaMobi, and the caller sees the change because
                // Parametros is a class.
                Par.NumPrevendaMobi = dBH.ExecuteScalar(DbHelper.CriarComando(cmdmobi), false).ToInt32();
                PreVendaStatusEntrega pStatus = new PreVendaStatusEntrega
                {
                    CodEmpresa = Par.CodEmpresa,
                    CodStatus = Par.Status,
                    Data = DateTime.Now,
                    Entregador = Par.Entregador,
                    NumPrevenda = Par.NumPrevendaMobi,
                    NumPreVendaSist = Par.NumPrevendaSist.ToString()
                };
                Entrega.Add(pStatus);
                dBH.ExecuteNonQueryLista<PreVendaStatusEntrega>(Entrega, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Par.CodEmpresa }, true);
            }

        }

        public static void AtualizarStatusPrevendaCabApp(int NumPedido,string Status)
        {
            // Doubling single quotes keeps the value inside the literal, e.g. O'K becomes O''K. A
            // null status becomes an empty string.
            string cmd = string.Format("update mobipharma..prevendacab set Status = '{0}'  where NumPreVenda = {1}; ",(Status ?? string.Empty).Replace("'", "''"),NumPedido);
            DAL.ExecuteNonQuery(CommandSql.Select(cmd));

        }

     
        /// <summary>
        /// Reads all rows of the order from the four MobiPharma tables regardless of company. It
        /// then hands the item, address and header lists to DbHelper, first for deletion and then
        /// for insertion, with Codempresa as the company array.
        /// </summary>
        public static void inserirPrevendaApp(int NumPreVenda, int Codempresa)
        {
            DbHelper dBH = new DalviZa.Db.DbHelper();
            
            List<PreVendaCab> Cab = dBH.GetListaObjetos<PreVendaCab>(DbHelper.CriarComando(string.Format(@"select CodEmpresa,NumPreVenda,DataVenda,CodPessoa,CodFormaPagto,DataBaixa,UsuarioBaixa,TotalVenda,Troco,Status from MobiPharma..PreVendaCab where NumPreVenda = {0};",
                NumPreVenda)));
            List<PreVendaItens> Itens = dBH.GetListaObjetos<PreVendaItens>(DbHelper.CriarComando(string.Format(@"select CodEmpresa,NumPreVenda,CodProduto,Quantidade,Preco,TotalItem from MobiPharma..PreVendaItens where NumPreVenda = {0};",
               NumPreVenda)));
            List<PreVendaEnderecoEntrega> Endereco = dBH.GetListaObjetos<PreVendaEnderecoEntrega>(DbHelper.CriarComando(string.Format(@"select CodEmpresa,NumPreVenda,CEP,Endereco,Bairro,CodCidade,Observacao from MobiPharma..PreVendaEnderecoEntrega where NumPreVenda =  {0};", 
                NumPreVenda)));
            List<PreVendaStatusEntrega> Status = dBH.GetListaObjetos<PreVendaStatusEntrega>(DbHelper.CriarComando(string.Format(@"select  CodEmpresa,Data , NumPreVenda ,CodStatus,NumPrevendaSist,Entregador from MobiPharma..PreVendaStatusEntrega where NumPreVenda =  {0};",
                 NumPreVenda)));

            // Items are processed before the address, and the header comes last.
            dBH.ExecuteNonQueryLista<PreVendaItens>(Itens, eTipoPersistencia.Deletar, eTipoReplicacao.Antes, new[] { Codempresa },false);
            dBH.ExecuteNonQueryLista<PreVendaItens>(Itens, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Codempresa },false);

            dBH.ExecuteNonQueryLista<PreVendaEnderecoEntrega>(Endereco, eTipoPersistencia.Deletar, eTipoReplicacao.Antes, new[] { Codempresa },false);
            dBH.ExecuteNonQueryLista<PreVendaEnderecoEntrega>(Endereco, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Codempresa },false);

            dBH.ExecuteNonQueryLista<PreVendaCab>(Cab, eTipoPersistencia.Deletar, eTipoReplicacao.Antes, new[] { Codempresa },false);
            dBH.ExecuteNonQueryLista<PreVendaCab>(Cab, eTipoPersistencia.Inserir, eTipoReplicacao.Antes, new[] { Codempresa },false);



        }

        /// <summary>
        /// Distancia holds kilometres from CalcularDistancia, or 0 when coordinates are missing.
        /// </summary>
        public class Empresa
        {
            public int CodEmpresa { get; set; }
            public double Latitude { get; set; }
            public double Longitude { get; set; }
            public double Distancia { get; set; }
        }

        public class endereco
        {
            public string Bairro { get; set; }
            public string Cidade { get; set; }
            public string Complemento { get; set; }
            public string Complemento2 { get; set; }
            public string Cep { get; set; }
        }
        /// <summary>
        /// One instance per order item. QtConf and CodCliente are not set by getPedido and stay 0.
        /// </summary>
        public class Pedido
        {
            public int NumPedido { get; set; }
            public DateTime DataHora { get; set; }
            public int CodProduto { get; set; }
            public string DescricaoProduto { get; set; }
            public int Qtdade { get; set; }
            public decimal PrecoUnitario { get; set; }
            public decimal TotalProd { get; set; }
            public string Status { get; set; }
            public string Cliente { get; set; }
            public string Contato { get; set; }
            public string FormaPag { get; set; }
            /// <summary>
            /// Store code: taken from the header when present, otherwise the nearest store, or 0 if
            /// geocoding found nothing.
            /// </summary>
            public int Loja { get; set; }
            public int QtConf { get; set; }
            public int CodCliente { get; set; }
            /// <summary>
            /// Always eight digits with leading zeros when built by getPedido.
            /// </summary>
            public string CEP { get; set; }
            public string Endereco { get; set; }
            public string Bairro { get; set; }
            public string Cidade { get; set; }
            public int CodCidade { get; set; }
            public decimal Troco { get; set; }
        }

        public class CodBarras
        {
            public string Barras { get; set; }
            public int CodProudto { get; set; }

        }

        /// <summary>
        /// Input for AtualizarStatusEntrega. Tela selects the branch, and Loja is not read there.
        /// </summary>
        public class Parametros
        {
            public int CodEmpresa { get; set; }
            public int Status { get; set; }
            public int NumPrevendaSist { get; set; }
            public string Entregador { get; set; }
            /// <summary>
            /// Filled by the caller except on the frmEntregas path, where it is looked up and
            /// overwritten.
            /// </summary>
            public int NumPrevendaMobi { get; set; }
            public bool Loja { get; set; }
            public string Tela { get; set; }
        }
    }






    /// <summary>
    /// Maps the header table for DbHelper. Properties marked CHAVE_PRIMARIA form the key used for
    /// its list operations.
    /// </summary>
    [DataBase(NOME = "MobiPharma..")]
    public class PreVendaCab
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        /// <summary>
        /// long here, while the static methods pass int order numbers.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumPreVenda { get; set; }
        public DateTime DataVenda { get; set; }

        public int CodPessoa { get; set; }

        public int CodFormaPagto { get; set; }

        public DateTime DataBaixa { get; set; }

        public string UsuarioBaixa { get; set; }
        /// <summary>
        /// Not in the select used by inserirPrevendaApp, so these stay 0 on copied headers.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public decimal UsuarioLatitude { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public decimal UsuarioLongitude { get; set; }

        public decimal TotalVenda { get; set; }

        public decimal Troco { get; set; }

        public string Status { get; set; }
    }

    /// <summary>
    /// Delivery address of an order. CEP is numeric, so leading zeros are only restored by
    /// formatting in getPedido.
    /// </summary>
    [DataBase(NOME = "MobiPharma..")]
    public class PreVendaEnderecoEntrega
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumPreVenda { get; set; }
        public int CEP { get; set; }

        public string Endereco { get; set; }

        public string Bairro { get; set; }

        public int CodCidade { get; set; }

        public string Observacao { get; set; }
    }

    /// <summary>
    /// Key includes CodProduto, giving one row per product per order and company.
    /// </summary>
    [DataBase(NOME = "MobiPharma..")]
    public class PreVendaItens
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumPreVenda { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }

        public int Quantidade { get; set; }

        public decimal Preco { get; set; }

        public decimal TotalItem { get; set; }
    }

    /// <summary>
    /// Key includes CodStatus, so an order carries one row per status code and company.
    /// </summary>
    [DataBase(NOME = "MobiPharma..")]
    public class PreVendaStatusEntrega
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumPrevenda { get; set; }
        public DateTime Data { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodStatus { get; set; }
        /// <summary>
        /// Text column filled from the integer NumPrevendaSist by ToString. It is also the column
        /// that the frmEntregas lookup filters on.
        /// </summary>
        public string NumPreVendaSist { get; set; }
        public string Entregador { get; set; }
    }


    /// <summary>
    /// Top-level geocoding response. Only Results is read, by ConverterLocalizacao.
    /// </summary>
    public class RetConsultaApiGeoGoogle
    {
        [JsonProperty("plus_code")]
        public PlusCode PlusCode { get; set; }


        [JsonProperty("results")]
        public List<Result> Results { get; set; }

        [JsonProperty("status")]
        public string Status { get; set; }
        /// <summary>
        /// Has no JsonProperty and defaults to empty; nothing in the shown code reads it.
        /// </summary>
        public string Mensagem { get; set; } = string.Empty;
    }

    public class PlusCode
    {
        [JsonProperty("compound_code")]
        public string CompoundCode { get; set; }

        [JsonProperty("global_code")]
        public string GlobalCode { get; set; }
    }

    /// <summary>
    /// One geocoding match; ConverterLocalizacao uses only Geometry.Location of the first match.
    /// </summary>
    public class Result
    {
        [JsonProperty("address_components")]
        public List<AddressComponent> AddressComponents { get; set; }

        [JsonProperty("formatted_address")]
        public string FormattedAddress { get; set; }

        [JsonProperty("geometry")]
        public Geometry Geometry { get; set; }

        [JsonProperty("place_id")]
        public string PlaceId { get; set; }

        [JsonProperty("plus_code")]
        public PlusCode PlusCode { get; set; }

        [JsonProperty("types")]
        public List<string> Types { get; set; }
    }

    public class AddressComponent
    {
        [JsonProperty("long_name")]
        public string LongName { get; set; }

        [JsonProperty("short_name")]
        public string ShortName { get; set; }

        [JsonProperty("types")]
        public List<string> Types { get; set; }
    }

    /// <summary>
    /// Location is the point used; viewport and bounds are deserialized but not read here.
    /// </summary>
    public class Geometry
    {
        [JsonProperty("location")]
        public LocationGoogle Location { get; set; }

        [JsonProperty("location_type")]
        public string LocationType { get; set; }

        [JsonProperty("viewport")]
        public Bounds Viewport { get; set; }

        [JsonProperty("bounds")]
        public Bounds Bounds { get; set; }
    }

    public class Bounds
    {
        [JsonProperty("northeast")]
        public LocationGoogle Northeast { get; set; }

        [JsonProperty("southwest")]
        public LocationGoogle Southwest { get; set; }
    }

    /// <summary>
    /// Coordinates in decimal degrees, passed on to GeoCoordinate through LocalizacaoEmp.
    /// </summary>
    public class LocationGoogle
    {
        [JsonProperty("lat")]
        public double Lat { get; set; }

        [JsonProperty("lng")]
        public double Lng { get; set; }
    }
}
