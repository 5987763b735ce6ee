/*
 * Holds per-session state passed between pages: numeric codes, a lookup table with its selected
 * result, report objects and a message text. HttpContextHelper keeps one instance of it for each
 * session.
 */
using System.IO;
using System.Data;

namespace WebConvenio.Classes
{
    public class Comunicacao
    {
        /// <summary>
        /// Reads the whole image file again on every get; FileMode.Open throws if the file is
        /// missing.
        /// </summary>
        public byte[] Bitmap
        {
            get
            {
                FileStream fs = new FileStream(@"C:\SOLDAREN\LogoEmpresa.jpg", System.IO.FileMode.Open);
                BinaryReader br = new BinaryReader(fs);
                int iBytes = (int)br.BaseStream.Length;
                byte[] Bils = new byte[iBytes];
                Bils = br.ReadBytes(iBytes);
                br.Close(); fs.Close();
                return Bils;
            }
        }
        public int CodigoConveniado { get; set; }
        public int CodigoEmpresa { get; set; }
        public object dtr { get; set; }
        public object TelaConsulta { get; set; }
        public string SourceMenber { get; set; }
        public object Relatorio { get; set; }
        public object DtRepot { get; set; }
        public DataTable ReadConsulta { get; set; }
        public string RetornoConsulta { get; set; }
        public string Alerta { get; set; }
        public bool LoginUs { get; set; }
    }
}
