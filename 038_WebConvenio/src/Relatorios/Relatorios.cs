using CrystalDecisions.CrystalReports.Engine;

namespace WebConvenio.Relatorios
{
    // The typed report classes the Cached* wrappers create; their .rpt files are not in the tree.
    public class ComprasConvSint : ReportDocument { }
    public class ComprasConveniadoEmpresa : ReportDocument { }
    public class ConveniadosEmpresa : ReportDocument { }
    public class ProdutoCompraConveniado : ReportDocument { }
}
