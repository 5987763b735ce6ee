/*
 * procRef group with the nProc and indProc strings.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class procRef
    {
        /// <summary>
        /// Backing field for nProc; the property reads and writes it with no checks.
        /// </summary>
        private string _nProc;

        public string nProc
        {
            get
            {
                return this._nProc;
            }
            set
            {
                this._nProc = value;
            }
        }
        public string indProc { get; set; }
    }
}
