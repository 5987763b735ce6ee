/*
 * Holds one lot of an item's product, keyed by NumLanc, CodEmpresa, SeqItem and NumLote (all
 * marked CHAVE_PRIMARIA). The lot fields carry their NF-e tag names through Coluna, and
 * NFBaseItens keeps these objects in its LotesProduto list.
 */
using System;
using DalviZa.Db;

namespace EvveTia.Classes.Notas
{
    public class NFBaseItensLote
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public Int32 CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public Int32 SeqItem { get; set; }

        public string ChaveNFE { get; set; }
        public string NumNF { get; set; }
        public long CodProduto { get; set; }
        public string CodBarra { get; set; }
        public string CodProdFornec { get; set; }

        [Coluna(CAMPO_NFE = "cProdANVISA")]
        public string CodProdAnvisa { get; set; }

        [Coluna(CAMPO_NFE = "nLote", CHAVE_PRIMARIA = true)]
        public string NumLote { get; set; }

        [Coluna(CAMPO_NFE = "qLote")]
        public float QuantLote { get; set; }

        /// <summary>
        /// DataFabr and DataValidade are non-nullable DateTime, so an absent date reads as
        /// DateTime.MinValue, never null.
        /// </summary>
        [Coluna(CAMPO_NFE = "dFab")]
        public DateTime DataFabr { get; set; }

        [Coluna(CAMPO_NFE = "dVal")]
        public DateTime DataValidade { get; set; }

        [Coluna(CAMPO_NFE = "vPMC")]
        public float PrecoMaximo { get; set; }
    }
}
