/*
 * Supplies localized descriptions: the constructor argument is a resource key, and on the first
 * read of Description it is replaced by the matching string from the assembly's embedded
 * description resources.
 */
using System;
using System.ComponentModel;
using System.Text;
namespace DevExpress.XtraTreeMap {
	[AttributeUsage(System.AttributeTargets.All)]
	class DevExpressXtraTreeMapLocalizedDescriptionAttribute : DescriptionAttribute {
		static System.Resources.ResourceManager rm;
		bool loaded;
		public DevExpressXtraTreeMapLocalizedDescriptionAttribute(string name) : base(name) { }
		public override string Description {
			get {
				if (!loaded) {
					loaded = true;
					if (rm == null) {
						// The second null check inside the lock stops concurrent first readers
						// from each creating the shared manager.
						lock (typeof(DevExpressXtraTreeMapLocalizedDescriptionAttribute)) {
							if (rm == null)
								rm = new System.Resources.ResourceManager("DevExpress.XtraTreeMap.Descriptions", typeof(DevExpressXtraTreeMapLocalizedDescriptionAttribute).Assembly);
						}
					}
					DescriptionValue = rm.GetString(base.Description);
				}
				return base.Description;
			}
		}
	}
}
