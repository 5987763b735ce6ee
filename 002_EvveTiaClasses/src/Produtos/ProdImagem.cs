/*
 * Stores product pictures as JPEG bytes in HISTORICO..PRODIMAGEM, keyed by IdImagem and
 * CodProduto, and decodes them back into Image objects. GetMaxId yields the next IdImagem for a
 * product so an insert can use it. BuscarImagem reads one picture and BuscarImagens reads all of a
 * product's pictures.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Drawing.Imaging;

namespace EvveTia.Classes.Produtos
{
    public class ProdImagem
    {
        public long IdImagem { get; set; }
        public long CodProduto { get; set; }
        public Image Imagem { get; set; }

        /// <summary>
        /// COALESCE turns a product with no pictures into 0, so its first id is 1.
        /// </summary>
        public long GetMaxId(long codProduto)
        {
            return Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select(string.Format("SELECT COALESCE(Max(IdImagem),0) FROM HISTORICO..PRODIMAGEM Where CodProduto = {0} ", codProduto))))+1;
        }

        public void Gravar(int tipo)  // 0 - INSERT / 1 - UPDATE / outros - EXCLUIR
        {
            string SQL = "";        
            MemoryStream ms = new MemoryStream();
            Imagem.Save(ms, ImageFormat.Jpeg);
            byte[] arrImage = ms.ToArray();

            switch (tipo)
            {
                case 0:
                    SQL += string.Format("INSERT INTO HISTORICO..PRODIMAGEM(IdImagem,CodProduto,Imagem) VALUES({0},{1},@IMG);", IdImagem,CodProduto);
                break;
                case 1:
                    SQL = string.Format("UPDATE HISTORICO..PRODIMAGEM SET Imagem = @IMG where IdImagem = {0} and CodProduto = {1} ", IdImagem,CodProduto);
                break;
                default:
                SQL = string.Format("DELETE FROM HISTORICO..PRODIMAGEM where IdImagem = {0} and CodProduto = {1} ", IdImagem, CodProduto);
                break;
            }

            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = SQL;
            if (tipo <= 1)
            {
                dbCommand.Parameters.Add(DAL.ObjectParameter("@IMG", arrImage, SqlDbType.Image));
            }
            DAL.ExecuteNonQuery(dbCommand);
        }

        /// <summary>
        /// Returns null when no row matches. The MemoryStream stays open because Image.FromStream
        /// needs its stream for as long as the image is used.
        /// </summary>
        public Image BuscarImagem(long idImagem, long codProduto)
        {
            object obj = DAL.ExecuteScalar(CommandSql.Select(String.Format("SELECT Imagem FROM HISTORICO..PRODIMAGEM Where IdImagem = {0} and CodProduto = {1}", idImagem,codProduto)));
            if (obj != null)
            {
                byte[] arrImage = (byte[])obj;
                MemoryStream ms = new MemoryStream(arrImage);
                Image img = Image.FromStream(ms);
                return img;
            }


            return null;
        }

        /// <summary>
        /// Returns an empty list when the product has no pictures; otherwise each row gets its own
        /// stream and decoded Image.
        /// </summary>
        public List<ProdImagem> BuscarImagens(long codProduto)
        {
            DataTable oDataTable = DAL.GetDataTable(CommandSql.Select(String.Format("SELECT IdImagem,CodProduto,Imagem FROM HISTORICO..PRODIMAGEM Where CodProduto = {0}", codProduto)));
            List<ProdImagem> prodImagens = new List<ProdImagem>();
            if (oDataTable.Rows.Count <= 0)
                return prodImagens;

            foreach (DataRow dr in oDataTable.Rows)
            {
                ProdImagem pi = new ProdImagem()
                {
                    CodProduto = dr["CodProduto"].ToInt64(),
                    IdImagem = dr["IdImagem"].ToInt64()
                };
                byte[] arrImage = (byte[])dr["Imagem"];
                MemoryStream ms = new MemoryStream(arrImage);
                pi.Imagem = Image.FromStream(ms);
                prodImagens.Add(pi);
            }
            return prodImagens;
        }
    }
}
