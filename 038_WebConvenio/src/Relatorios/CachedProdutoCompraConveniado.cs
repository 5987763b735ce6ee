/*
 * Provides the ProdutoCompraConveniado Crystal report through ICachedReport. The report is flagged
 * cacheable, does not share database logon info and uses the shared default timeout. Each
 * CreateReport call hands back a new report that carries this component's Site.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using CrystalDecisions.ReportSource;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace WebConvenio.Relatorios
{
	[ToolboxBitmapAttribute(typeof(ExportOptions), "report.bmp")]
	public class CachedProdutoCompraConveniado : Component, ICachedReport
	{
		public CachedProdutoCompraConveniado()
		{
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool IsCacheable
		{
			get { return true; }
			// Because the setter does nothing, the property always reads true.
			set { }
		}
  
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool ShareDBLogonInfo
		{
			get { return false; }
			set { }
		}
   
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual TimeSpan CacheTimeOut
		{
			get { return CachedReportConstants.DEFAULT_TIMEOUT; }
			// Assigned timeouts are discarded, and the constant default is always returned.
			set {  }
		}
   
      
		public virtual ReportDocument CreateReport()
		{
			ProdutoCompraConveniado rpt = new ProdutoCompraConveniado();
			rpt.Site = this.Site;
			return rpt;
		}
   
		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			// Null is returned, so the request adds nothing to the cache key.
			return null;
		}
	}
}
