/*
 * Exposes the ComprasConveniadoEmpresa Crystal report through ICachedReport. Its cache settings
 * are fixed: cacheable, logon info not shared, and the default timeout. Each CreateReport call
 * returns a new report carrying this component's Site.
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
	public class CachedComprasConveniadoEmpresa : Component, ICachedReport
	{
		public CachedComprasConveniadoEmpresa()
		{
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool IsCacheable
		{
			get { return true; }
			// Setting this has no effect, and reads keep returning true.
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
			// Any assigned timeout is dropped in favour of the shared default.
			set {  }
		}
   
      
		public virtual ReportDocument CreateReport()
		{
			ComprasConveniadoEmpresa rpt = new ComprasConveniadoEmpresa();
			rpt.Site = this.Site;
			return rpt;
		}
   
		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			// A null result adds no custom key for the request.
			return null;
		}
	}
}
