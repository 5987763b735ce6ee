/*
 * Body of an NFe: Id and versao become attributes and the groups become child elements. The
 * constructor pre-creates ide, emit, dest and transp, plus an empty soldaren list. avulsa,
 * retirada, entrega, total, cobr, pag and infAdic start null, and XmlSerializer leaves null
 * members out.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using EvveTia.Classes.Notas.NFE.BaseNFe;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class infNFe
    {
        [XmlAttribute("Id")]
        public string Id { get; set; }
        [XmlAttribute("versao")]
        public string versao { get; set; }
        public ide ide { get; set; }
        public emit emit { get; set; }
        public avulsa avulsa { get; set; }
        public dest dest { get; set; }

        /// <summary>
        /// dest is pre-created by the constructor, so it is written unless a caller sets it to
        /// null.
        /// </summary>
        public bool ShouldSerializedest()
        {
            return this.dest != null;
        }

        public retirada retirada { get; set; }
        public entrega entrega { get; set; }
        [XmlElement("")]
        public List<soldaren> soldaren { get; set; }
        public total total { get; set; }
        public transp transp { get; set; }
        public cobr cobr { get; set; }
        [XmlElement]
        public List<pag> pag { get; set; }

        /// <summary>
        /// A null pag list writes nothing. Otherwise each item becomes its own pag element, with no
        /// wrapper.
        /// </summary>
        public bool ShouldSerializepag()
        {
            return this.pag != null;
        }

        public infAdic infAdic { get; set; }

        public infNFe()
        {
            ide ide = new ide();
            this.ide = ide;

            emit emit = new emit();
            this.emit = emit;

            dest dest = new dest();
            this.dest = dest;

            List<soldaren> soldaren = new List<soldaren>();
            this.soldaren = soldaren;

            transp transp = new transp();
            this.transp = transp;
        }
    }
}
