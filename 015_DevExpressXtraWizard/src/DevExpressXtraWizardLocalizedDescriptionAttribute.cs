/*
 * Gives a design-time description by using the constructor string as a key into the assembly's
 * DevExpress.XtraWizard.Descriptions resources on first read, with one resource manager shared by
 * all instances.
 */
#pragma warning disable 1591

namespace DevExpress.XtraWizard {
	using System;
	using System.Resources;
	using System.ComponentModel;
	[AttributeUsage(AttributeTargets.All)]
	class DevExpressXtraWizardLocalizedDescriptionAttribute : DescriptionAttribute {
		private static ResourceManager rm;
		private bool loaded;
		public DevExpressXtraWizardLocalizedDescriptionAttribute(string name) : base(name) { }
		public override string Description {
			get {
				if(!this.loaded) {
					// Set before the lookup, so each instance swaps its key for the looked-up text
					// at most once.
					loaded = true;
					if(rm == null) {
						// Checked again under the lock so concurrent first reads create one shared
						// manager.
						lock(typeof(DevExpressXtraWizardLocalizedDescriptionAttribute)) 
							if(rm == null) rm = new ResourceManager("DevExpress.XtraWizard.Descriptions", typeof(DevExpressXtraWizardLocalizedDescriptionAttribute).Assembly);
					}
					this.DescriptionValue = rm.GetString(base.Description);
				}
				return base.Description;
			}
		}
	}
}
#pragma warning restore 1591
