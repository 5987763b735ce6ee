/*
 * Wraps the ComprasConvSint Crystal report for report caching: it always reports itself as
 * cacheable with the shared default timeout, and it builds a fresh report on each CreateReport
 * call.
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
	public class CachedComprasConvSint : Component, ICachedReport
	{
		public CachedComprasConvSint()
		{
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool IsCacheable
		{
			get { return true; }
			// The setter discards the assigned value, so IsCacheable stays true.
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
			// Assignments are ignored, and the timeout always comes from
			// CachedReportConstants.DEFAULT_TIMEOUT.
			set {  }
		}
   
      
		public virtual ReportDocument CreateReport()
		{
			ComprasConvSint rpt = new ComprasConvSint();
			rpt.Site = this.Site;
			return rpt;
		}
   
		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			// Returns null, so no request-specific cache key is supplied.
			return null;
		}
	}
}
