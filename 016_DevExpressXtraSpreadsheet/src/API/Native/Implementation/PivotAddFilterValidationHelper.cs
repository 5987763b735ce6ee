/*
 * Declares an empty helper class whose only member is a public parameterless constructor.
 */
namespace DevExpress.XtraSpreadsheet.API.Native.Implementation {
	class PivotAddFilterValidationHelper {
		public PivotAddFilterValidationHelper() {
		}


	}
}
