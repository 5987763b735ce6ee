/*
 * Static helpers grouped in one class, with no shared state beyond the two public culture fields,
 * so each method can be called on its own and in any order. They cover network lookups (host IPv4
 * addresses and a reachability probe), WinForms chores (reusing an open form, detaching a handler
 * by name), page slicing of lists, day-by-day date lists, fixed-width padding and word wrapping,
 * and XML serialization to an XmlDocument and back from a string. FormatNumeric builds on
 * LimparCaracteres, which hands the filtering to Geral.FiltrarNumeros. A small OperatorsSql struct
 * follows the class.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Net.NetworkInformation;
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Globalization;


using System.Data;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Linq.Expressions;
using System.Reflection;
using DalviZa.Util;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using DevComponents.DotNetBar;
using DevComponents.Editors;


#pragma warning disable RECS0165 // Asynchronous methods should return a Task instead of void

namespace EvveTia.Classes.Config
{
    public static class Function
    {
        public static CultureInfo ptBR = new CultureInfo("pt-BR");
        public static NumberFormatInfo NumberFormat = CultureInfo.InvariantCulture.NumberFormat;

        /// <summary>
        /// The argument is never read; it only lets the compiler infer T, which is how an empty
        /// list of an anonymous type can be created.
        /// </summary>
        public static List<T> CreateListT<T>(T type)
        {
            return new List<T>();
        }

        public static bool IsInternetConnected(string url)
        {
            // The Uri is built outside the try, so a malformed url throws UriFormatException to
            // the caller instead of returning false.
            System.Uri myuri = new Uri(url);
            System.Net.WebRequest webrequest = System.Net.WebRequest.Create(myuri);
            try
            {
                // Any exception from GetResponse, including the WebException raised when there is
                // no connection or the server returns an HTTP error status, makes the method
                // return false; the response body is never read.
                System.Net.WebResponse webresponse = webrequest.GetResponse();
                webresponse.Close();
                webrequest = null;
                return true;
            }
            catch
            {
                webrequest = null;
                return false;
            }
        }

        public static void RemoveEvent(object obj, object target, string methodName, string strMethod)
        {
            // methodName is the event's name and strMethod is the name of an instance method on
            // target. The rebuilt delegate has the same target and method as the subscribed
            // handler, which is what RemoveEventHandler matches on. An unknown event name leaves
            // eventInfo null, and the next line then throws.
            EventInfo eventInfo = obj.GetType().GetEvent(methodName);
            Delegate dele = Delegate.CreateDelegate(eventInfo.EventHandlerType, target, strMethod);
            eventInfo.RemoveEventHandler(obj, dele);
        }

        /// <summary>
        /// Retorna todos os IPS da maquina. 
        /// </summary>
        /// <returns></returns>
        public static IEnumerable<string> GetAddresses()
        {
            var host = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName());
            return host.AddressList.Where(
                ip => ip.AddressFamily == AddressFamily.InterNetwork)
                .Select(ip => ip.ToString())
                .ToList();
        }

        public static bool IsDate(string StrDateTime)
        {
            DateTime dtReturn = DateTime.MinValue;
            // Parsing uses the current culture after trimming, so the same text can pass on one
            // machine and fail on another; a null argument throws at Trim.
            if (DateTime.TryParse(StrDateTime.Trim(),out dtReturn))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public static string IPComputador
        {
            get
            {
                var host = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName());
                // Picks the first IPv4 address, in AddressList order, whose text contains the
                // literal shown; First throws InvalidOperationException when none matches.
                string Ip = host.AddressList.Where(l => l.AddressFamily == AddressFamily.InterNetwork && l.ToString().Contains("192.")).ToList().Select(l => l.ToString()).First();


                return Ip;
            }
        }

        public static string ComputerName
        {
            get
            {
                return System.Net.Dns.GetHostName().ToUpper();
            }
        }

        public static void OpenForm(this Form frm)
        {
            Form frmAux = frm;

            frmAux = System.Windows.Forms.Application.OpenForms[frm.Name];
            if (frmAux == null)
                frm.Show();
            else
            {
                // The new instance is disposed and the already open one is brought forward, so
                // only one form with that Name stays open; the caller's own variable still refers
                // to the disposed form, because clearing frm only clears the parameter.
                frm.Dispose();
                frm = null;
                frmAux.Show();
                frmAux.Activate();
                frmAux.Focus();
            }


        }

        /// <summary>
        /// Paginação de grid
        /// </summary>
        /// <param name="lstObject"></param>
        /// <param name="nameButtonPage"></param>
        /// <param name="lstConfigPages">[pagina atual, total de paginas, registros por pagina]</param>
        /// <returns></returns>
        public static List<T> PaginarGrid<T>(List<T> lstObject, string nameButtonPage, List<int> lstConfigPages)
        {
            // lstConfigPages must hold at least three items: current page (1-based), total pages
            // and records per page.
            int paginaAtual = lstConfigPages[0];
            int totalPaginas = lstConfigPages[1];
            int registrosPagina = lstConfigPages[2];

            switch (nameButtonPage)
            {
                case "PageFirst":
                    paginaAtual = 1;
                    break;
                case "PagePrevious":
                    if (paginaAtual > 1)
                    {
                        paginaAtual--;
                        break;
                    }

                    paginaAtual = 1;
                    break;
                case "PageNext":
                    if (paginaAtual < totalPaginas)
                    {
                        paginaAtual++;
                        break;
                    }

                    paginaAtual = totalPaginas;
                    break;
                case "PageLast":
                    paginaAtual = totalPaginas;
                    break;
            }


            // Example: current page 3, total 5, 10 per page and PageNext gives page 4, so
            // Skip(30).Take(10) returns items 30 to 39. An unrecognized button name keeps the
            // page; a short last page returns fewer items.
            List<T> lstResult = lstObject.Skip((paginaAtual - 1) * registrosPagina).Take(registrosPagina).ToList();
            // The new page number is written back into the caller's list, so the next call
            // continues from it; the total and the page size are left unchanged.
            lstConfigPages[0] = paginaAtual;

            return lstResult;
        }

        public static List<T> PaginarObjectListT<T>(List<T> lstObject, int paginaAtual, int itensPagina)
        {
            // paginaAtual is 1-based, so page 2 with 20 per page skips 20 items. A page past the
            // end returns an empty list, and page 0 gives a negative skip, which Skip treats as
            // zero.
            List<T> lstResult = lstObject.Skip((paginaAtual - 1) * itensPagina).Take(itensPagina).ToList();
            return lstResult;
        }

        public static decimal ArredondarCasasDecimais(decimal Value, int Tamanho = 2)
        {
            // Math.Round on a decimal rounds halves to the even digit: 2.345 becomes 2.34 and
            // 2.355 becomes 2.36.
            Value = Math.Round(Value, Tamanho);
            return Value;
        }

        /// <summary>
        /// Retorna uma lista de string [dd-MM-yy] retorna as datas no intervalo 
        /// </summary>
        /// <param name="DataIni"></param>
        /// <param name="DataFim"></param>
        /// <returns></returns>
        public static List<string> RetornaDataIntervalo(DateTime DataIni, DateTime DataFim)
        {
            List<string> lstDatas = new List<string>();

            // Both ends are included, and the time of day takes part in the comparison. A start at
            // 10:00 and an end at 08:00 three days later give three entries, because the fourth
            // would pass the end. A start after the end gives an empty list.
            for (DateTime dt = DataIni; dt <= DataFim; dt = dt.AddDays(1))
            {
                lstDatas.Add(dt.ToString("dd-MM-yy"));
            }
            return lstDatas;
        }

        /// <summary>
        /// Retorna uma lista com as datas a partir da data inicial pela quantidade de dias
        /// </summary>
        /// <param name="DataIni"></param>
        /// <param name="Dias"></param>
        /// <returns></returns>
        public static List<DateTime> RetornaDataIntervalo(DateTime DataIni, int Dias)
        {
            List<DateTime> lstDatas = new List<DateTime>();
            DateTime dtIni = DataIni;
            // Produces exactly Dias entries, starting with DataIni itself: Dias 3 gives DataIni,
            // plus one day and plus two days; zero or a negative count gives an empty list.
            for (int i = 1; i <= Dias; i++)
            {
                lstDatas.Add(dtIni);
                dtIni = dtIni.AddDays(1);
            }
            return lstDatas;
        }

        /// <summary>
        /// Filtra o texto recebido e limpa todos os caracteres exceto numeros de 0 á 9
        /// </summary>
        /// <param name="texto">Texto</param>
        /// <returns></returns>
        public static string LimparCaracteres(string texto)
        {
            return Geral.FiltrarNumeros(texto);
        }
        public static string FormatNumeric(object Numero, int QuantCasas)
        {
            if (Numero == null) Numero = 0;
            string Temp = LimparCaracteres(Numero.ToString());

            // If the filtered text is 12345, a width of 3 keeps the leftmost 123, and a width of 7
            // pads it to 0012345.
            if (Temp.Length > QuantCasas) Temp = Temp.Substring(0,QuantCasas);
            return Temp.PadLeft(QuantCasas, Convert.ToChar("0"));
        }
        public static string FormatString(string Text, int QuantCasas, int Direcao)
        {
            if (Text == null) Text = "";
            if (Text.Length > QuantCasas) Text = Text.Substring(0, QuantCasas);
            // Direcao 0 pads on the right, so the text is left-aligned; any other value pads on
            // the left. For example, "ab" with width 4 gives "ab  " or "  ab".
            if (Direcao == 0)
            {
                return Text.PadRight(QuantCasas, Convert.ToChar(" "));
            }
            else
            {
                return Text.PadLeft(QuantCasas, Convert.ToChar(" "));
            }
        }

        /// <summary>
        /// QBUIRAR FRASE AO MEIO
        /// </summary>
        /// <param name="limiteCorte">QUANTIDADE MAXIMA DE CARACTERES POR LINHA NAO CONTANDO O CARACTERE RECEBIDO</param>
        /// <param name="CaracteresIgnorados">CARACTERES QUE VAO SER IGNORADOS CASSO SEJA RECEBIDO NO FINAL ELES VAO PRA O INICIO DA PROXIMA LINHA</param>
        /// <returns></returns>
        public static string[] QuebrarFrase(string texto,int limiteCorte,string[] CaracteresIgnorados = null)
        {
            StringBuilder sbQuebrado = new StringBuilder();
            if (CaracteresIgnorados == null)
                CaracteresIgnorados = new string[] { "", " " };  //Caraceteres permitidos. 

            string textoTemp;
            // Trace with texto "abc def ghi" and limiteCorte 5. The character at index 5 is 'e',
            // which is not ignored, so the cut "abc d" is shortened to its last space, giving
            // "abc". Then " def ghi" yields " def", and " ghi" fits, so the lines are abc, def and
            // ghi. When the character at the limit is an ignored one, by default a space, the cut
            // falls exactly at the limit.
            do
            {
                textoTemp = texto;
                if (textoTemp.Length > limiteCorte)
                {
                    if (!CaracteresIgnorados.Contains(textoTemp.Substring(limiteCorte, 1)))
                    {
                        string strSubFrase = textoTemp.Substring(0, limiteCorte);
                        if (strSubFrase.LastIndexOf(" ") > 0)
                        {
                            // retira ultimo caracter ,caso ele seja diferente dos aceitos
                            textoTemp = strSubFrase.Substring(0, strSubFrase.LastIndexOf(" "));
                        }
                        else textoTemp = strSubFrase;
                    }
                    else
                        textoTemp = textoTemp.Substring(0, limiteCorte);
                }
                texto = texto.Replace(textoTemp, "");
                sbQuebrado.AppendLine(textoTemp.Trim());
            } while (texto.Length > 0);

            // AppendLine writes Environment.NewLine, so splitting on '\n' alone leaves a trailing
            // '\r' on each line and adds one final empty element.
            return sbQuebrado.ToString().Split('\n');
        }

        #region Serailizador e Deserializador
        //metodo para serializar uma classe pública
        public static XmlDocument Serializar(object objectToSerialize,string strUrl = null)
        {
            XmlSerializerNamespaces xmlnsEmpty = new XmlSerializerNamespaces();

            if (strUrl == null)
            {
                strUrl = "http://www.portalfiscal.inf.br/nfe";
            }
            // The map binds the empty prefix to strUrl, or to a fixed default when strUrl is null,
            // so elements in that namespace are written without a prefix. Supplying any map also
            // stops the serializer from adding its own xsi and xsd declarations.
            xmlnsEmpty.Add("", strUrl);

            System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();
            System.Xml.XmlDocument xmlDocument = new System.Xml.XmlDocument();
            System.Xml.XmlWriter xmlWriter = System.Xml.XmlWriter.Create(memoryStream);
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(objectToSerialize.GetType());
            xmlSerializer.Serialize(xmlWriter, objectToSerialize, xmlnsEmpty);

            // The writer buffers its output, so it is flushed before the stream is rewound;
            // without rewinding, Load would start reading at the end of the stream.
            xmlWriter.Flush();
            memoryStream.Flush();
            memoryStream.Position = 0;

            xmlDocument.Load(memoryStream);

            return xmlDocument;
        }

        /// <summary>
        /// Serializar qualquer objeto  passado
        /// </summary>
        /// <param name="objectToSerialize"></param>
        /// <returns></returns>
        public static XmlDocument SerializeXml(object objectToSerialize)
        {
            System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();
            System.Xml.XmlDocument xmlDocument = new System.Xml.XmlDocument();
            System.Xml.XmlWriter xmlWriter = System.Xml.XmlWriter.Create(memoryStream);
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(objectToSerialize.GetType());
            xmlSerializer.Serialize(xmlWriter, objectToSerialize);

            xmlWriter.Flush();
            memoryStream.Flush();
            memoryStream.Position = 0;
            xmlDocument.Load(memoryStream);

            return xmlDocument;
        }

        //metodo para deserializar uma string XML
        public static T DeserializeXml<T>(string xml) where T : class, new()
        {
            XmlSerializer xmlSerializer = null;

            XmlDocument xmlDocument = new XmlDocument();
            T result = default(T);

            try
            {
                // Any failure returns null, so callers can tell bad XML from an empty object.
                result = new T();
                System.IO.StringReader reader = new System.IO.StringReader(xml);
                // The new T() instance only supplies the runtime type, which is exactly T, and is
                // then replaced by the deserialized object. A null xml makes StringReader throw,
                // and the catch turns that into null.
                xmlSerializer = new System.Xml.Serialization.XmlSerializer(result.GetType());
                result = (T)xmlSerializer.Deserialize(reader);
                return result;
            }
            catch (Exception)
            {
                return default(T);
            }
        }
        #endregion

    }

    /// <summary>
    /// Classe usada no DALHelperGeneric, para passar um Field e um Value dentro de wherein Com Mais de um.
    /// </summary>
    public struct OperatorsSql
    {
        public string Select { get; set; }
        public string Where { get; set; }
        public string Field { get; set; }
        public object Value { get; set; }
    }
}
