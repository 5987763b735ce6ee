/*
 * Makes the ConveniadosEmpresa Crystal report cacheable through ICachedReport, with fixed settings
 * and the shared default timeout; CreateReport returns a new report instance on every call.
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
	public class CachedConveniadosEmpresa : Component, ICachedReport
	{
		public CachedConveniadosEmpresa()
		{
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool IsCacheable
		{
			get { return true; }
			// The empty setter leaves the value fixed at true.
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
			// Writes are ignored, so every instance uses CachedReportConstants.DEFAULT_TIMEOUT.
			set {  }
		}
   
      
		public virtual ReportDocument CreateReport()
		{
			ConveniadosEmpresa rpt = new ConveniadosEmpresa();
			rpt.Site = this.Site;
			return rpt;
		}
   
		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			// No custom key is produced for any request.
			return null;
		}
	}
}
