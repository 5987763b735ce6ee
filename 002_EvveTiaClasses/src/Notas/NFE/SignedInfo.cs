/*
 * Groups the canonicalization method, signature method and reference of an XML signature.
 */
namespace EvveTia.Classes.Notas.NFE

{
    public class SignedInfo
    {
        public CanonicalizationMethod CanonicalizationMethod { get; set; }
        public SignatureMethod SignatureMethod { get; set; }
        public Reference Reference { get; set; }
    }
}
