/*
 * Loads, deletes and saves the products attached to a benefit in the BeneficioProduto table,
 * turning the stored Base64 image text into Image objects and back. Buscar reads rows into
 * objects. When the image column is empty it uses a bundled dollar-sign image and sets NsImg.
 * Gravar reverses this: it writes an empty image string for items flagged NsImg and Base64 text
 * for the others. BuscarBeneficioProduto returns a DataTable with a readable Tipo label instead of
 * objects.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;

namespace EvveTia.Classes.Beneficios
{
    /// <summary>
    /// QtdProd, Id and NsImg carry Coluna(NAO_MAPEADA = true), and none of them is among the
    /// columns this class selects or inserts.
    /// </summary>
    public class BeneficioProduto
    {
        public int CodBeneficio { get; set; }

        public string DescricaoItem { get; set; }

        public int QtdPontos { get; set; }

        /// <summary>
        /// In the Tipo label built by BuscarBeneficioProduto, TrocaValor 0 means an item and 1
        /// means a discount, whose kind TipoValor then picks.
        /// </summary>
        public byte TrocaValor { get; set; }

        public byte TipoValor { get; set; }

        public float Valor { get; set; }

        public Image Imagem { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int QtdProd { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int Id { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public bool NsImg { get; set; }

        public static List<BeneficioProduto> Buscar(int CodBeneficio)
        {
            var Ben = new List<BeneficioProduto>();
            var select = DAL.ObjectCommand();
            // The reader is read by position 0 to 6, so this column list must keep its order.
            select.CommandText = "select CodBeneficio,DescricaoItem,QtdPontos,TrocaValor,TipoValor,Valor,Imagem from BeneficioProduto WHERE CodBeneficio =" + CodBeneficio;
            using (var dr = DAL.GetDataReader(select))
            {
                // If the reader is null, an empty list is returned.
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        // If a column fails to convert, such as a null numeric value or invalid
                        // Base64 text, that row is skipped and reading continues with the next
                        // one.
                        try
                        {
                            var imagemBase = Convert.ToString(dr[6]);
                            Ben.Add(new BeneficioProduto
                            {
                                CodBeneficio = Convert.ToInt32(dr[0]),
                                DescricaoItem = Convert.ToString(dr[1]),
                                QtdPontos = Convert.ToInt32(dr[2]),
                                TrocaValor = Convert.ToByte(dr[3]),
                                TipoValor = Convert.ToByte(dr[4]),
                                Valor = Convert.ToSingle(dr[5]),
                                Imagem = string.IsNullOrEmpty(imagemBase) ? Properties.Resources.dollar_sign : Base64ToImage(imagemBase),
                                NsImg = string.IsNullOrEmpty(imagemBase),
                            });
                        }
                        catch (Exception) { }
                    }
                }
            }
            return Ben;
        }

        public static DataTable BuscarBeneficioProduto(int CodBeneficio)
        {
            // Example: TrocaValor 1 with TipoValor 0 gives DESCONTO VALOR, and TrocaValor 1 with
            // TipoValor 3 gives DESCONTO PERCENTUAL. Any TrocaValor other than 0 or 1 gives the
            // fallback label. The trailing 0 adds an unnamed constant column.
            string comand = $@"SELECT DescricaoItem, QtdPontos, 
	                                                                           CASE WHEN TrocaValor = 0  
		                                                                        THEN 'ITEM' 
		                                                                        WHEN TrocaValor = 1 
			                                                                        THEN 
				                                                                        CASE WHEN TipoValor = 0 
					                                                                        THEN 'DESCONTO VALOR' 
					                                                                        ELSE 'DESCONTO PERCENTUAL' 
				                                                                        END 
			                                                                        ELSE 'NÃO IDENDITIFADO' 
		                                                                        END AS Tipo, Valor, 0
                                                                        FROM soldarenNEW..BeneficioProduto
                                                                        WHERE CodBeneficio = {CodBeneficio}
                                                                        ";

            var db = new DbHelper();
            var dt = db.GetDataTable(DbHelper.CriarComando(comand));
            return dt;
        }

        /// <summary>
        /// Convert.FromBase64String throws FormatException on malformed text, and Buscar's per-row
        /// catch absorbs it.
        /// </summary>
        public static Image Base64ToImage(string base64String)
        {
            byte[] imageBytes = Convert.FromBase64String(base64String);
            // The stream stays open for the lifetime of the image, as Image.FromStream requires.
            var ms = new MemoryStream(imageBytes, 0, imageBytes.Length);
            return Image.FromStream(ms, true);
        }

        public static void Excluir(int CodBeneficio)
        {
            // Removes every product row of the benefit.
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE from DETNEW..BeneficioProduto WHERE CodBeneficio =" + CodBeneficio + " "));
        }

        public static void Excluir(BeneficioProduto Ben)
        {
            // Removes only the row whose description matches. Single quotes are doubled so the
            // text stays one SQL literal.
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE from DETNEW..BeneficioProduto WHERE CodBeneficio =" +
                Ben.CodBeneficio + " and DescricaoItem = '" + Ben.DescricaoItem?.Replace("'", "''") + "'"));
        }

        /// <summary>
        /// Encodes by saving the image to a file named Img plus the current HHmmss time plus .jpg
        /// in the working directory, reading those bytes back and deleting the file. If the save
        /// fails it returns an empty string, which Gravar stores as no image.
        /// </summary>
        public static string ImageToBase64(Image image)
        {
            using (MemoryStream ms = new MemoryStream())
            {

                string file = DateTime.Now.ToString("HHmmss") + ".jpg";

                try
                {
                    image.Save("Img" + file);
                }
                catch { return ""; }

                byte[] imageBytes = File.ReadAllBytes("Img" + file);
                string base64String = Convert.ToBase64String(imageBytes);
                try
                {
                    // A failed delete is ignored and leaves the file on disk.
                    File.Delete("Img" + file);
                }
                catch { }
                return base64String;
            }
        }

        /// <summary>
        /// Only inserts rows: it does not remove a benefit's existing products. All inserts are
        /// sent together as one command list.
        /// </summary>
        public static void Gravar(List<BeneficioProduto> Gm)
        {
            string Img = "";
            var cmds = new List<IDbCommand>();
            foreach (var item in Gm)
            {
                Img = "";
                if (!item.NsImg)
                {
                    Img = ImageToBase64(item.Imagem);
                }
                cmds.Add(DbHelper.CriarComando("Insert into DETNEW..BeneficioProduto(CodBeneficio,DescricaoItem,QtdPontos,TrocaValor,TipoValor,Valor,Imagem) VALUES (" +
                item.CodBeneficio + ",'" + item.DescricaoItem?.Replace("'", "''") + "'," + item.QtdPontos + "," + item.TrocaValor +
                "," + item.TipoValor + "," + Config.Extension.ToDecimal(item.Valor).ToString("0.00").Replace(",", ".") + ",'" + Img + "');"));
            }
            new DbHelper().ExecuteNonQueryListaComandos(cmds, eTipoReplicacao.ConcentradoraOuPrincipal);
        }
    }
}
