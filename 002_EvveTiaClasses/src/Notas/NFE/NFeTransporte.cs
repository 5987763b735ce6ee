/*
 * Carries the transport data of an issued invoice as stored in NFeTransporte: freight mode,
 * volumes, weights, vehicle plate and plate state. The constructor sets every field to zero or an
 * empty string, with ModFrete as the text "0", so a new instance has no null strings. FindLanc
 * loads the row that matches an NFSaidaCab on NumLanc, ChaveNFE and CodEmpresa together.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Notas.NFE.FuncoesDiversas;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Notas.NFE
{
    using FuncoesDiversas;
    using DalviZa.Db;

    [DataBase(NOME = "DETNEW..")]
    public class NFeTransporte
    {
        #region Transporte

        public long NumLanc { get; set; }
        public string ChaveNFe { get; set; }
        public int CodEmpresa { get; set; }
        public int CodPessoa { get; set; }
        public string ModFrete { get; set; }
        public int QuantVolumes { get; set; }
        /// <summary>
        /// The weights are float, so values read back can carry binary rounding, for example 0.1 is
        /// not exact.
        /// </summary>
        public float PesoLiquido { get; set; }
        public float PesoBruto { get; set; }
        public string Especie { get; set; }
        public string Marca { get; set; }
        public int NumeroVolumes { get; set; }
        public string PlacaVeiculo { get; set; }
        public string UFVeiculo { get; set; }

        #endregion
        public NFeTransporte()
        {
            NumLanc = 0;
            ChaveNFe = string.Empty;
            CodEmpresa = 0;
            CodPessoa = 0;
            // ModFrete is text, so its default is the string "0" rather than a number.
            ModFrete = "0";
            QuantVolumes = 0;
            PesoLiquido = 0;
            PesoBruto = 0;
            Especie = string.Empty;
            Marca = string.Empty;
            NumeroVolumes = 0;
            PlacaVeiculo = string.Empty;
            UFVeiculo = string.Empty;
        }
        /// <summary>
        /// All three header values must match at once; a header whose NumLanc or key differs from
        /// the stored row finds nothing.
        /// </summary>
        public static NFeTransporte FindLanc(NFSaidaCab nfCab)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("NumLanc,ChaveNFe,CodEmpresa,CodPessoa, ");
            sql.Append("ModFrete,QuantVolumes,PesoLiquido,PesoBruto,  ");
            sql.Append("Especie,Marca,NumeroVolumes,PlacaVeiculo,UFVeiculo ");
            sql.Append("From NFeTransporte ");
            sql.Append("Where NumLanc = @NumLanc ");
            sql.Append("And ChaveNfe = @ChaveNFE ");
            sql.Append("And CodEmpresa = @CodEmpresa ");

            IDbCommand com = DAL.ObjectCommand();
            com.CommandText = sql.ToString();
            com.Parameters.Add(DAL.ObjectParameter("@NumLanc", nfCab.NumLanc));
            com.Parameters.Add(DAL.ObjectParameter("@ChaveNFE", nfCab.ChaveNFE));
            com.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", nfCab.CodEmpresa));

            return Gerenciador.Find<NFeTransporte>(com);
        }

    }
}
