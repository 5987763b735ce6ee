/*
 * Record with fixed REG "1101" and twenty-one settable strings, grouped as document fields, then
 * four PIS fields, then account and period fields. Because the PIS values are independent strings,
 * VL_PIS is not derived from VL_BC_PIS and ALIQ_PIS here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1101
    {
        public string REG { get { return "1101"; } }
        public string COD_PART { get; set; }
        public string COD_ITEM { get; set; }
        public string COD_MOD { get; set; }
        public string SER { get; set; }
        public string SUB_SER { get; set; }
        public string NUM_DOC { get; set; }
        public string DT_OPER { get; set; }
        public string CHV_NFE { get; set; }
        public string VL_OPER { get; set; }
        public string CFOP { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string IND_ORIG_CRED { get; set; }
        /// <summary>
        /// Reg1501 repeats this field list with CST_COFINS, VL_BC_COFINS, ALIQ_COFINS and VL_COFINS
        /// in place of these four PIS fields.
        /// </summary>
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
        public string COD_CCUS { get; set; }
        public string DESC_COMPL { get; set; }
        public string PER_ESCRIT { get; set; }
        public string CNPJ { get; set; }
    }
}
