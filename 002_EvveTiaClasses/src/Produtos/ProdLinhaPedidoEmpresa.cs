/*
 * Holds the purchasing settings of a product line for one company (delivery lead time, three
 * review periods and three service levels tagged A, B and C, buyer, purchase limit and company
 * name) and loads lists of them from the database. Each static loader builds a SQL string, reads
 * it through DAL.GetDataReader, copies every row into a new instance and closes the reader before
 * returning. GetLinhaPedidoEmpresas starts from an order header, while the other loaders start
 * from ProdLinha joined to ProdLinhaSoldaren and EmpresaNf. Code lists meant for IN clauses pass
 * through SomenteNumeros before they are spliced into the SQL text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System.Diagnostics;
namespace EvveTia.Classes.Produtos
{
    public class ProdLinhaPedidoEmpresa
    {
        public int CodLinha { get; set; }
        public int NumPedido { get; set; }
        public string Descricao { get; set; }
        public int CodEmpresa { get; set; }
        /// <summary>
        /// These defaults only matter when a loader leaves a field unset, as in the line-only rows
        /// of Buscar(true). GetLinhaPedidoEmpresas turns a null lead time into 1 in SQL, not 3.
        /// </summary>
        public int PrazoEntrega { get; set; } = 3;
        public int RevisaoA { get; set; } = 7;
        public int RevisaoB { get; set; } = 14;
        public int RevisaoC { get; set; } = 28;
        /// <summary>
        /// Service levels default to 100 here, and the order query also substitutes 100 for null,
        /// so both paths give the same value.
        /// </summary>
        public decimal NivelServicoA { get; set; } = 100;
        public decimal NivelServicoB { get; set; } = 100;
        public decimal NivelServicoC { get; set; } = 100;
        public string Comprador { get; set; } = string.Empty;
        public string RazaoSocial { get; set; } = string.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        decimal limCompra = 0;
        public decimal LimiteCompra
        {
            get => this.limCompra;
            set => this.limCompra = value;
        }
        /// <summary>
        /// Gives the company code padded to four digits, a separator and the company name. For
        /// example, CodEmpresa 7 with RazaoSocial "ABC" gives "0007 | ABC". Codes longer than four
        /// digits are kept whole.
        /// </summary>
        public string EmpresaFull => this.CodEmpresa.ToString().PadLeft(4, '0') + " | " + this.RazaoSocial;
        /// <summary>
        /// Reduces a code list to digits and commas and treats null as empty. For example, "1, 2;3"
        /// becomes "1,23", so only commas keep codes apart.
        /// </summary>
        private static string SomenteNumeros(string lista)
        {
            return new string((lista ?? string.Empty).Where(c => (c >= '0' && c <= '9') || c == ',').ToArray());
        }
        /// <summary>
        /// Lists the line/company settings for one order number, one item per PedidoCabecalho row
        /// of that order. The long order number read back is narrowed by ToInt32 into the int
        /// NumPedido.
        /// </summary>
        public static List<ProdLinhaPedidoEmpresa> GetLinhaPedidoEmpresas(long numPedido)
        {
            // Both joins are left joins, so header rows with no ProdLinhaSoldaren match still come
            // back. The EmpresaNf join also compares against pld.CodEmpresa, which is null in that
            // case, so RazaoSocial comes back null as well. numPedido is written straight into the
            // text.
            var reader = DAL.GetDataReader(CommandSql.Select($@"select  
                                                            pc.CodLinha,
                                                            pc.CodEmpresa,
                                                            pc.NumPedido,
                                                            NomeLinha as Descricao,
                                                            RA as RevisaoA,
                                                            RB as RevisaoB,
                                                            RC as RevisaoC,
                                                            coalesce(NivelServicoA,100) as NivelServicoA,
                                                            coalesce(NivelServicoB,100) as NivelServicoB,
                                                            coalesce(NivelServicoC,100) as NivelServicoC,
                                                            coalesce(PrazoEntrega,1) as PrazoEntrega,
                                                            pld.LimiteCompra,
                                                            emp.RazaoSocial,
                                                            pld.Comprador
                                                            from DETNEW..PedidoCabecalho pc
                                                            left join DETNEW..ProdLinhaSoldaren pld on pld.CodLinha = pc.CodLinha and pc.CodEmpresa = pld.CodEmpresa
                                                            left join DETNEW..EmpresaNf emp on emp.CodEmpresa = pc.CodEmpresa and pld.CodEmpresa = emp.CodEmpresa
                                                            where NumPedido = {numPedido}"));
            var list = new List<ProdLinhaPedidoEmpresa>();
            while (reader.Read())
            {
                list.Add(new ProdLinhaPedidoEmpresa
                {
                    CodEmpresa = reader["CodEmpresa"].ToInt32(),
                    CodLinha = reader["CodLinha"].ToInt32(),
                    NivelServicoA = reader["NivelServicoA"].ToDecimal(),
                    NivelServicoB = reader["NivelServicoB"].ToDecimal(),
                    NivelServicoC = reader["NivelServicoC"].ToDecimal(),
                    RevisaoA = reader["RevisaoA"].ToInt32(),
                    RevisaoB = reader["RevisaoB"].ToInt32(),
                    RevisaoC = reader["RevisaoC"].ToInt32(),
                    Descricao = reader["Descricao"].ToString(),
                    Comprador = reader["Comprador"].ToString(),
                    PrazoEntrega = reader["PrazoEntrega"].ToInt32(),
                    LimiteCompra = reader["LimiteCompra"].ToDecimal(),
                    NumPedido = reader["NumPedido"].ToInt32(),
                    RazaoSocial = reader["RazaoSocial"].ToString()
                });
            }
            reader.Close();
            return list;
        }
        /// <summary>
        /// Lists settings for the given companies, limited to lines whose code appears in the Chave
        /// column of a table named Temp, which must already hold those codes when the query runs.
        /// The inner joins drop lines with no ProdLinhaSoldaren row or no EmpresaNf row. NumPedido
        /// is not read and stays 0.
        /// </summary>
        public static List<ProdLinhaPedidoEmpresa> GetLinhaPedidoEmpresasPedido(string empresas)
        {
            // empresas is filtered by SomenteNumeros first, so "1,3" yields CodEmpresa in (1,3).
            var reader = DAL.GetDataReader(CommandSql.Select("SELECT ProdLinha.CodLinha, ProdLinha.Descricao, ProdLinhaSoldaren.PrazoEntrega, ProdLinhaSoldaren.RevisaoA, ProdLinhaSoldaren.RevisaoB, ProdLinhaSoldaren.RevisaoC, ProdLinhaSoldaren.NivelServicoA, ProdLinhaSoldaren.NivelServicoB, ProdLinhaSoldaren.NivelServicoC, ProdLinhaSoldaren.Comprador, ProdLinhaSoldaren.LimiteCompra, EmpresaNf.CodEmpresa, EmpresaNf.RazaoSocial FROM ProdLinha INNER JOIN ProdLinhaSoldaren ON ProdLinha.CodLinha = ProdLinhaSoldaren.CodLinha INNER JOIN EmpresaNf ON ProdLinhaSoldaren.CodEmpresa = EmpresaNf.CodEmpresa WHERE ProdLinhaSoldaren.CodEmpresa in (" + SomenteNumeros(empresas) + ") and ProdLinha.CodLinha IN(Select Chave FROM Temp)"));
            var list = new List<ProdLinhaPedidoEmpresa>();
            while (reader.Read())
            {
                list.Add(new ProdLinhaPedidoEmpresa
                {
                    CodEmpresa = reader["CodEmpresa"].ToInt32(),
                    CodLinha = reader["CodLinha"].ToInt32(),
                    NivelServicoA = reader["NivelServicoA"].ToDecimal(),
                    NivelServicoB = reader["NivelServicoB"].ToDecimal(),
                    NivelServicoC = reader["NivelServicoC"].ToDecimal(),
                    RevisaoA = reader["RevisaoA"].ToInt32(),
                    RevisaoB = reader["RevisaoB"].ToInt32(),
                    RevisaoC = reader["RevisaoC"].ToInt32(),
                    Descricao = reader["Descricao"].ToString(),
                    Comprador = reader["Comprador"].ToString(),
                    PrazoEntrega = reader["PrazoEntrega"].ToInt32(),
                    LimiteCompra = reader["LimiteCompra"].ToDecimal(),
                    RazaoSocial = reader["RazaoSocial"].ToString()
                });
            }
            reader.Close();
            return list;
        }
        /// <summary>
        /// Lists settings for the line codes in linhas and the company codes in empresas, keeping
        /// only pairs present in ProdLinhaSoldaren that have a matching EmpresaNf row. linhas must
        /// not be null, because Replace is called on it before SomenteNumeros.
        /// </summary>
        public static List<ProdLinhaPedidoEmpresa> GetLinhaPedidoEmpresasPerfil(string linhas, string empresas)
        {
            // linhas may arrive as a filter fragment. "codLinha  IN(5,9)" loses its prefix and ")"
            // and gives "5,9". With a single-space prefix, Replace does not remove it, but
            // SomenteNumeros then drops the letters, spaces and "(" and still gives "5,9".
            var reader = DAL.GetDataReader(CommandSql.Select("SELECT ProdLinha.CodLinha, ProdLinha.Descricao, ProdLinhaSoldaren.PrazoEntrega, ProdLinhaSoldaren.RevisaoA, ProdLinhaSoldaren.RevisaoB, ProdLinhaSoldaren.RevisaoC, ProdLinhaSoldaren.NivelServicoA, ProdLinhaSoldaren.NivelServicoB, ProdLinhaSoldaren.NivelServicoC, ProdLinhaSoldaren.Comprador, ProdLinhaSoldaren.LimiteCompra, EmpresaNf.CodEmpresa, EmpresaNf.RazaoSocial FROM ProdLinha INNER JOIN ProdLinhaSoldaren ON ProdLinha.CodLinha = ProdLinhaSoldaren.CodLinha INNER JOIN EmpresaNf ON ProdLinhaSoldaren.CodEmpresa = EmpresaNf.CodEmpresa WHERE ProdLinhaSoldaren.CodLinha in (" + SomenteNumeros(linhas.Replace("codLinha  IN(", "").Replace(")", "")) + ") and ProdLinhaSoldaren.CodEmpresa in (" + SomenteNumeros(empresas) + ") "));
            var list = new List<ProdLinhaPedidoEmpresa>();
            while (reader.Read())
            {
                list.Add(new ProdLinhaPedidoEmpresa
                {
                    CodEmpresa = reader["CodEmpresa"].ToInt32(),
                    CodLinha = reader["CodLinha"].ToInt32(),
                    NivelServicoA = reader["NivelServicoA"].ToDecimal(),
                    NivelServicoB = reader["NivelServicoB"].ToDecimal(),
                    NivelServicoC = reader["NivelServicoC"].ToDecimal(),
                    RevisaoA = reader["RevisaoA"].ToInt32(),
                    RevisaoB = reader["RevisaoB"].ToInt32(),
                    RevisaoC = reader["RevisaoC"].ToInt32(),
                    Descricao = reader["Descricao"].ToString(),
                    Comprador = reader["Comprador"].ToString(),
                    PrazoEntrega = reader["PrazoEntrega"].ToInt32(),
                    RazaoSocial = reader["RazaoSocial"].ToString(),
                    LimiteCompra = reader["LimiteCompra"].ToDecimal()
                });
            }
            reader.Close();
            return list;
        }
        /// <summary>
        /// Lists either every line/company settings pair or, when distintasPorLinha is set, every
        /// product line once with only its code and description.
        /// </summary>
        public static List<ProdLinhaPedidoEmpresa> Buscar(bool distintasPorLinha = false)
        {
            // The condition is negated: false selects the joined query and true selects the plain
            // ProdLinha query.
            var reader = DAL.GetDataReader(CommandSql.Select(!distintasPorLinha ?
                "SELECT ProdLinha.CodLinha, ProdLinha.Descricao, ProdLinhaSoldaren.PrazoEntrega, ProdLinhaSoldaren.RevisaoA, ProdLinhaSoldaren.RevisaoB, ProdLinhaSoldaren.RevisaoC, ProdLinhaSoldaren.NivelServicoA, ProdLinhaSoldaren.NivelServicoB, ProdLinhaSoldaren.NivelServicoC, ProdLinhaSoldaren.Comprador, ProdLinhaSoldaren.LimiteCompra, EmpresaNf.CodEmpresa, EmpresaNf.RazaoSocial " +
                "FROM ProdLinha " +
                "INNER JOIN ProdLinhaSoldaren ON ProdLinha.CodLinha = ProdLinhaSoldaren.CodLinha " +
                "INNER JOIN EmpresaNf ON ProdLinhaSoldaren.CodEmpresa = EmpresaNf.CodEmpresa" :
                "SELECT ProdLinha.CodLinha, ProdLinha.Descricao " +
                "FROM ProdLinha;"));
            var list = new List<ProdLinhaPedidoEmpresa>();
            // This branch must follow the same choice as the query, because the line-only query
            // returns no CodEmpresa or setting columns. Items built here keep the property
            // defaults, for example PrazoEntrega 3 and RevisaoA 7.
            if (distintasPorLinha)
            {
                while (reader.Read())
                {
                    list.Add(new ProdLinhaPedidoEmpresa
                    {
                        CodLinha = reader["CodLinha"].ToInt32(),
                        Descricao = reader["Descricao"].ToString(),
                    });
                }
            }
            else
            {
                // The inner joins leave out lines without a ProdLinhaSoldaren row and lines whose
                // company is missing from EmpresaNf.
                while (reader.Read())
                {
                    list.Add(new ProdLinhaPedidoEmpresa
                    {
                        CodEmpresa = reader["CodEmpresa"].ToInt32(),
                        CodLinha = reader["CodLinha"].ToInt32(),
                        NivelServicoA = reader["NivelServicoA"].ToDecimal(),
                        NivelServicoB = reader["NivelServicoB"].ToDecimal(),
                        NivelServicoC = reader["NivelServicoC"].ToDecimal(),
                        RevisaoA = reader["RevisaoA"].ToInt32(),
                        RevisaoB = reader["RevisaoB"].ToInt32(),
                        RevisaoC = reader["RevisaoC"].ToInt32(),
                        Descricao = reader["Descricao"].ToString(),
                        Comprador = reader["Comprador"].ToString(),
                        PrazoEntrega = reader["PrazoEntrega"].ToInt32(),
                        RazaoSocial = reader["RazaoSocial"].ToString(),
                        LimiteCompra = reader["LimiteCompra"].ToDecimal()
                    });
                }
            }
            reader.Close();
            return list;
        }
    }
}
