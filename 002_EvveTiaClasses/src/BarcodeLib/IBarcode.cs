using System.Collections.Generic;

namespace BarcodeLib
{
	#region Interfaces
	/// <summary>
	/// An interface that represents a barcode of any type.
	/// </summary>
	internal interface IBarcode
	{
		#region Properties
		/// <summary>
		/// The value of the barcode that is encoded into a series of bars and spaces to uniquely identify the item to be bar coded.
		/// </summary>
		string Encoded_Value { get; }
		/// <summary>
		/// The raw data that was used to generate this encoding
		/// </summary>
		string RawData { get; }
		/// <summary>
		/// A list of all the error messages returned by this object.
		/// </summary>
		List<string> Errors { get; }
		#endregion
	}
	#endregion
}
