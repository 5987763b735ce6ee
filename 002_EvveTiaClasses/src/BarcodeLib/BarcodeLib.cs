namespace BarcodeLib
{
	#region Enumerations
	/// <summary>
	/// Alignment of the barcode image within the control.
	/// </summary>
	public enum AlignmentPositions
	{
		/// <summary>
		/// Horizontal placement of the barcode image inside the control.
		/// </summary>
		CENTER,
		LEFT,
		RIGHT
	}
	/// <summary>
	/// Location for optional label to be placed on the barcode
	/// </summary>
	public enum LabelPositions
	{
		/// <summary>
		/// Label position, combining top or bottom with left, center or right.
		/// </summary>
		TOPLEFT,
		TOPCENTER,
		TOPRIGHT,
		BOTTOMLEFT,
		BOTTOMCENTER,
		BOTTOMRIGHT
	}
	/// <summary>
	/// The image type that will be created.
	/// </summary>
	public enum SaveTypes
	{
		JPG,
		BMP,
		PNG,
		GIF,
		TIFF,
		/// <summary>
		/// No image format has been chosen.
		/// </summary>
		UNSPECIFIED
	}
	#endregion
}
