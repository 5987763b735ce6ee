/*
 * Static settings helpers: the database connection string from the XML settings file, a validity
 * limit date driven by a configuration value, decimal rounding, and the database server's current
 * time, either as a DateTime or as ISO 8601 text with a UTC offset. The two server helpers build
 * their commands with DAL.ObjectCommand and read a single value through DAL.ExecuteScalar.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Util;
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.Xml.XPath;

namespace EvveTia.Classes.Config
{
    public class Parametrizacao
    {
        private static readonly string pathXmlConfig = string.Concat(Directory.GetCurrentDirectory(), @"\XmlConfigProg.xml");

        public static bool ConectionStringDatabase(out string conection)
        {
            // The relative path resolves against the current directory. A missing file, or a file
            // without the ConnectionString element, gives false and an empty string; otherwise the
            // method returns true and the first element's value.
            if (!File.Exists("XmlConfigProg.xml"))
            {
                conection = string.Empty;
                return false;
            }
            else if (XDocument.Load("XmlConfigProg.xml").XPathSelectElements("Root/ConfigConection/ConnectionString").ToList().Count == 0)
            {
                conection = string.Empty;
                return false;
            }
            else
            {
                conection = XDocument.Load("XmlConfigProg.xml").XPathSelectElements("Root/ConfigConection/ConnectionString").FirstOrDefault().Value;
                return true;
            }
        }

        public static DateTime DataValProdLimiteRec()
        {

            // The setting is read as a month count: 6 gives today plus six months, and AddMonths
            // moves a day 31 to the last day of a shorter month. Text that is not a number makes
            // Convert.ToInt32 throw.
            int intQuant = Convert.ToInt32(ConfiguracaoGeral.W_MESVALIDADERECEBIMENTO);

            DateTime dt = DateTime.Today.AddMonths(intQuant);

            return dt;
        }

        public static decimal ArredondarCasasDecimais(decimal Value, int Tamanho = 2)
        {
            Value = Math.Round(Value, Tamanho);
            return Value;
        }

        /// <summary>
        /// Retorna data atual do servidor
        /// </summary>
        /// <returns></returns>
        public static DateTime DataAtualServidor()
        {
            System.Data.IDbCommand objCommand = DAL.ObjectCommand();
            objCommand.CommandText = "Select GetDate() ";
            return Convert.ToDateTime(DAL.ExecuteScalar(objCommand));

        }

        /// <summary>
        /// Preparada para SqlServer caso v aser usado para outros bancos alterar 
        /// </summary>
        /// <returns></returns>
        public static string DataFormatoUTCServidor()
        {
            StringBuilder sbSql = new StringBuilder();
            // Style 127 gives ISO 8601 text, and varchar(19) cuts it right after the seconds.
            sbSql.Append("declare @dataBase varchar(19) = CONVERT(varchar(19),GETDATE(),127) ");
            sbSql.Append("declare @timeZone int = DATEDIFF(HOUR, GETUTCDATE(), GETDATE()) ");
            sbSql.Append("Select @dataBase + ");
            // The sign is '-' for a negative offset and '+' otherwise, including a zero
            // offset.
            sbSql.Append("(CASE WHEN @timeZone < 0 THEN '-' ELSE '+' END) + ");
            // This pads with as many zeros as the offset has digits: an offset of -3 gives -03:00,
            // while a two-digit offset such as 10 gives +0010:00.
            sbSql.Append("REPLICATE('0',len(Cast(ABS(@timeZone)as varchar(2)))) + ");
            sbSql.Append("Cast(ABS(@timeZone)as varchar(2)) + ':00' ");
            System.Data.IDbCommand objCommand = DAL.ObjectCommand(sbSql.ToString());
            return Convert.ToString(DAL.ExecuteScalar(objCommand));
        }

       


    }
}
