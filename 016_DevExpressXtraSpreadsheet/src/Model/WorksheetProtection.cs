/*
 * Declares four event-handler delegate types for adding and removing defined names, at workbook
 * scope and at worksheet scope. Each delegate takes a sender and its own matching event-args type.
 */
namespace DevExpress.XtraSpreadsheet.Model {
	#region WorkbookAddEventHandler
	public delegate void DefinedNameWorkbookAddEventHandler(object sender, DefinedNameWorkbookAddEventArgs e);
	#endregion
	#region WorkbookRemoveEventHandler
	public delegate void DefinedNameWorkbookRemoveEventHandler(object sender, DefinedNameWorkbookRemoveEventArgs e);
	#endregion
	#region WorksheetAddEventhandler
	public delegate void DefinedNameWorksheetAddEventHandler(object sender, DefinedNameWorksheetAddEventArgs e);
	#endregion
	#region WorksheetRemoveEventHandler
	public delegate void DefinedNameWorksheetRemoveEventHandler(object sender, DefinedNameWorksheetRemoveEventArgs e);
	#endregion
}
