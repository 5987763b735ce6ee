/*
 * Maps a row of the benefit-card table and loads one by card number with a parameterised query,
 * returning whatever DbHelper.GetObjeto builds from that command.
 */
using DalviZa.Db;

namespace EvveTia.Classes.Beneficios
{
    /// <summary>A benefit card (DETNEW..CartoesBeneficio): its number, programme and accumulated points.</summary>
    [DataBase(NOME = "DETNEW..")]
    public class CartoesBeneficio
    {
        /// <summary>
        /// NumCartao and CodBeneficio together form the key, but Buscar filters on NumCartao alone.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public double NumCartao { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodBeneficio { get; set; }
        public int PontosAcum { get; set; }

        public static CartoesBeneficio Buscar(double numCartao)
        {
            var cmd = DbHelper.CriarComando("SELECT NumCartao, CodBeneficio, PontosAcum FROM DETNEW..CartoesBeneficio WHERE NumCartao = @NumCartao");
            cmd.AddParametros("@NumCartao", numCartao);
            return new DbHelper().GetObjeto<CartoesBeneficio>(cmd);
        }
    }
}
