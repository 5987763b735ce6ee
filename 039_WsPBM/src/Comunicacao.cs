/*
 * Holds the state that pages share within one session. Global creates one instance in
 * Session["Comunicacao"] when the session starts. A caller page then puts a DataTable in
 * ReadConsulta and a column name in SourceMenber before opening the Consultas modal. Consultas
 * writes the picked value into RetornoConsulta, or "-1" on cancel, and the caller's timer reads
 * that value and resets it to null. Members only store and return values, with no validation.
 */
using System.Web;

namespace WsPBM
{
    public class Comunicacao
    {
        public string Operacao { get; set; }

        private string UsrAtual;
        private string Solicit;
        private int IdCliente;
        private string RtCons;
        private bool LogUs;

        object Relator;
        object TelRet;

        public int CodigoConveniado { get; set; }

        public int CodigoEmpresa { get; set; }

        public object dtr { get; set; }

        public object TelaConsulta { get; set; }

        System.Data.DataTable DataRe;
        public object Relatorio
        {
            get
            {
                return Relator;
            }
            set
            {
                Relator = value;
            }
           
        }
        public object DtRepot { get; set; }
        public System.Data.DataTable ReadConsulta
        {
            get
            {
                return DataRe;
            }
            set
            {
                DataRe = value;
                if (TelaConsulta != null)
                {
                }
            }
            
        }

        public string SourceMenber { get; set; }

        /// <summary>
        /// Null means the lookup has no answer yet. The Timer1_Tick handlers of the caller pages
        /// keep polling while it is null.
        /// </summary>
        public string RetornoConsulta 
        {
            get
            {
               
                return RtCons;
            } 
            set
            {
                RtCons = value;

            }
        }

        public string Alerta { get; set; }

        public bool LoginUs
        {
            get
            {
                return LogUs;
            }
            set
            {
                LogUs = value;
            }
        }
        
    }
}
