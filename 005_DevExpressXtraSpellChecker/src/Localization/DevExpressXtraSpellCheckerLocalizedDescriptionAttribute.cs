/*
 * Supplies a description attribute whose text is fetched once, on first read, from a shared
 * resource table, using the constructor argument as the key.
 */
using System;
using System.Text;
using System.ComponentModel;
using System.Resources;

namespace DevExpress.XtraSpellChecker.Localization {
	using DevExpress.Utils;
	[AttributeUsage(AttributeTargets.All)]
	class DevExpressXtraSpellCheckerLocalizedDescriptionAttribute : DescriptionAttribute {
		static ResourceManager rm;
		bool loaded;
		public DevExpressXtraSpellCheckerLocalizedDescriptionAttribute(string name) : base(name) {}
		public override string Description {
			get {
				if(!loaded) {
					loaded = true;
					// Double-checked lock ensures concurrent first reads create the shared
					// ResourceManager only once.
					if(rm == null)
						lock(typeof(DevExpressXtraSpellCheckerLocalizedDescriptionAttribute)) 
							if(rm == null) rm = new ResourceManager("DevExpress.XtraSpellChecker.Descriptions", typeof(DevExpressXtraSpellCheckerLocalizedDescriptionAttribute).Assembly);
					// Replaces the key with its looked-up text; a missing key yields null.
					DescriptionValue = rm.GetString(base.Description);
				}
				return	base.Description;
			}
		}
	}
}
