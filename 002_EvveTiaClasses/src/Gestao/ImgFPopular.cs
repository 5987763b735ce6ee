/*
 * Stores and retrieves document images in SNGPC..ImgFPopular, keyed by company, CPF and an Id
 * numbered per company and CPF. Gravar encodes the Image as JPEG and sends the bytes as the @IMG
 * parameter. It embeds the other values as text, with strings escaped by Texto. The Buscar
 * overloads return metadata only and leave Imagem unset. BuscarImagem then loads one picture's
 * bytes when they are needed.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace EvveTia.Classes.Gestao
{
    public class ImgFPopular
    {
       public int CodEmpresa { get; set; }

        public long Id { get; set; }

        public string CPF { get; set; }

        public DateTime Data { get; set; }

        public Image Imagem { get; set; }

        public string Autorizacoes { get; set; }

        public TipoDocumento Tipo { get; set; }

        /// <summary>
        /// Gravar writes this value to the Tipo column. The Buscar methods read that column into
        /// Tipo instead, so loaded objects keep tipoDoc at 0.
        /// </summary>
        public int tipoDoc { get; set; }
    
        private static string Texto(string valor)
        {
            // Doubles each apostrophe so the value can sit inside a quoted SQL literal; for
            // example, a'b becomes a''b. A null value becomes an empty literal.
            return valor == null ? "" : valor.Replace("'", "''");
        }
    
        public void Gravar()
        {
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            string SQL = "";
            MemoryStream ms = new MemoryStream();
            // Imagem must be set before calling Gravar. It is re-encoded as JPEG whatever its
            // source format.
            this.Imagem.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
            byte[] img = ms.ToArray();

            // A positive Id is treated as an existing row, which is deleted and inserted again in
            // the same batch rather than updated.
            if (Id > 0)
            {
                SQL = "DELETE FROM SNGPC..ImgFPopular where CodEmpresa = " + CodEmpresa.ToString() + " AND CPF ='" + Texto(CPF) + "' AND Id =" + Id.ToString() + " ;";
            }
            else
            {
                // Ids are counted per CodEmpresa and CPF: with Ids 1 and 3 stored the new one is
                // 4, and with none stored it is 1. The value is kept in this.Id, so the caller
                // sees it after Gravar.
                Id = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(Id),0)+1 from SNGPC..ImgFPopular Where CodEmpresa = " + CodEmpresa.ToString() + " AND CPF ='" + Texto(CPF) + "'")));
            }

            // Data is embedded as dd/MM/yyyy HH:mm:ss text, while the image goes in through the
            // @IMG parameter added below.
            SQL = SQL + " INSERT INTO SNGPC..ImgFPopular(CodEmpresa,Id,CPF,Data,Imagem,Autorizacoes,Tipo) VALUES(" + CodEmpresa.ToString() + "," + Id.ToString() + ",'" + Texto(CPF) + "','" + Data.ToString("dd/MM/yyyy HH:mm:ss") + "', @IMG ,'" + Texto(Autorizacoes) + "'," + tipoDoc.ToString() + ");";

            db.AddParametros("@IMG", img);

            db.ExecuteNonQuery(SQL);

        }


       
        public static Image BuscarImagem(string CPF, long Id)
        {
            // The lookup matches on CPF and Id only, so CodEmpresa plays no part. When no row
            // matches, the method returns null.
            using (IDataReader reader = DAL.GetDataReader(CommandSql.Select("SELECT Imagem FROM SNGPC..ImgFPopular Where CPF ='" + Texto(CPF) + "' and Id =" + Id.ToString())))
            {
                if (reader.Read())
                {
                    byte[] data = (byte[])reader.GetValue(0);
                    // The stream is left open because an Image created by Image.FromStream needs
                    // its stream for as long as the Image is in use.
                    MemoryStream ms = new MemoryStream(data);
                    Image img = Image.FromStream(ms);
                    return img;
                }
                else
                {
                    return null;
                }
            }
        
        }
        public static List<ImgFPopular> Buscar(double Tamanho)
        {
            List<ImgFPopular> ListaImg = new List<ImgFPopular>();
            ImgFPopular img = new ImgFPopular();
            // Returns records whose stored image is longer than Tamanho bytes, without the image
            // data. Id is read through Convert.ToInt32, and Tipo is unboxed directly into the
            // enum.
            using (IDataReader reader = DAL.GetDataReader(CommandSql.Select("SELECT CodEmpresa,Id,CPF,Data,Autorizacoes,Tipo FROM SNGPC..ImgFPopular Where DATALENGTH(imagem) >" + Tamanho.ToString())))
            {
                while(reader.Read()){
                    img = new ImgFPopular() { CodEmpresa = Convert.ToInt32(reader.GetValue(0)), Id = Convert.ToInt32(reader.GetValue(1)), CPF = Convert.ToString(reader.GetValue(2)), Data = Convert.ToDateTime(reader.GetValue(3)), Autorizacoes = Convert.ToString(reader.GetValue(4)), Tipo = (TipoDocumento)reader.GetValue(5) };
                    ListaImg.Add(img);
                }
            }
            return ListaImg;
        
        }

        public static List<ImgFPopular> Buscar(string CPF)
        {
            List<ImgFPopular> ListaImg = new List<ImgFPopular>();
            ImgFPopular img = new ImgFPopular();
            // Lists every image record for the CPF across all companies, again without the image
            // bytes.
            using (IDataReader reader = DAL.GetDataReader(CommandSql.Select("SELECT CodEmpresa,Id,CPF,Data,Autorizacoes,Tipo FROM SNGPC..ImgFPopular Where CPF ='" + Texto(CPF) + "'")))
            {
                while (reader.Read())
                {
                    img = new ImgFPopular() { CodEmpresa = Convert.ToInt32(reader.GetValue(0)), Id = Convert.ToInt32(reader.GetValue(1)), CPF = Convert.ToString(reader.GetValue(2)), Data = Convert.ToDateTime(reader.GetValue(3)), Autorizacoes = Convert.ToString(reader.GetValue(4)), Tipo = (TipoDocumento)reader.GetValue(5) };
                    ListaImg.Add(img);
                }
            }
            return ListaImg;
        
        }

    }

    
}
