/*
 * Installs a spreadsheet command factory that swaps the save, save-as and print-preview commands
 * for versions driven by SpreadsheetForm, while the wrapper base class forwards all other ids to
 * the previous factory. SetNewCommandFactory reads the current service, wraps it and puts the
 * wrapper in its place. Save sets the form's documentSaveInProgress flag, lets form.DoSave decide
 * whether the control's save runs and then refreshes the title and file info. Save-as overrides
 * Execute and leaves the whole job to form.DoSaveAs. Print preview opens a ribbon preview with the
 * options, page settings and print setup commands hidden.
 */
using DevExpress.XtraSpreadsheet;
using fvp3.Forms;
using DevExpress.XtraSpreadsheet.Services;
using DevExpress.XtraSpreadsheet.Commands;
using System.Windows.Forms;
using DevExpress.Utils.Commands;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrintingLinks;

namespace fvp3.Helper
{
    class SpreadsheetHelper
    {
        /// <summary>
        /// IOS 13.0.5 erstzt dieses Service nun für die Commands Save, SaveAs, und PrintPreview
        /// </summary>
        /// <param name="control"></param>
        /// <param name="form"></param>
        public static void SetNewCommandFactory(SpreadsheetControl control, SpreadsheetForm form)
        {
            // The current factory must be read before it is replaced so the wrapper can forward to
            // it; calling this twice wraps the first custom factory inside a second one.
            var curService = (ISpreadsheetCommandFactoryService)control.GetService(typeof(ISpreadsheetCommandFactoryService));
            var service = new CustomSpreadsheetCommandFactoryService(control, curService, form);
            control.ReplaceService<ISpreadsheetCommandFactoryService>(service);

        }
    }






    public class CustomSpreadsheetCommandFactoryService : SpreadsheetCommandFactoryServiceWrapper
    {
        readonly ISpreadsheetCommandFactoryService service;
        readonly SpreadsheetControl control;
        SpreadsheetForm form;


        public CustomSpreadsheetCommandFactoryService(SpreadsheetControl control, ISpreadsheetCommandFactoryService service, SpreadsheetForm form)
            : base(service)
        {
            this.control = control;
            this.service = service;
            this.form = form;
        }


        public override SpreadsheetCommand CreateCommand(SpreadsheetCommandId id)
        {            
            // Ids are distinct, so the order of these checks does not change the result.
            if (id == SpreadsheetCommandId.FileSave)
                return new CustomSaveDocumentCommand(this.control, form);
            if (id == SpreadsheetCommandId.FileSaveAs)
                return new CustomSaveDocumentAsCommand(this.control, form);
            if (id == SpreadsheetCommandId.FilePrintPreview)
                return new CustomPrintPreviewCommand(this.control, form);

            // The wrapper base forwards to the service passed to its constructor, which is the
            // original factory.
            return base.CreateCommand(id);
        }



        public class CustomSaveDocumentCommand : DevExpress.XtraSpreadsheet.Commands.SaveDocumentCommand
        {
            SpreadsheetForm form;

            public CustomSaveDocumentCommand(SpreadsheetControl control, SpreadsheetForm form)
                : base(control)
            {
                this.form = form;
            }


            protected override void UpdateUIStateCore(ICommandUIState state)
            {
                // The base sets the enabled state before the form mirrors it on its save button.
                base.UpdateUIStateCore(state);

                form.SaveButtonStateUpdated(state.Enabled);


            }

                                    

            protected override void ExecuteCore()
            {
                // The flag is set for the duration of DoSave and the base save, and reset
                // afterwards even when DoSave declines.
                form.documentSaveInProgress = true;

                // Only a true result from DoSave lets the control save and the title be updated
                // from GetCurrentFileName.
                if (form.DoSave())
                {
                    base.ExecuteCore();
                    form.Text = form.GetCurrentFileName();
                    form.UpdateFileInfo();
                }

                form.documentSaveInProgress = false;

            }
        }



        public class CustomSaveDocumentAsCommand : SaveDocumentAsCommand
        {
            SpreadsheetForm form;

            public CustomSaveDocumentAsCommand(SpreadsheetControl control, SpreadsheetForm form)
                : base(control)
            {
                this.form = form;
            }


            protected override void UpdateUIStateCore(ICommandUIState state)
            {
                base.UpdateUIStateCore(state);



            }


            /// <summary>
            /// Execute itself is overridden rather than ExecuteCore, so none of the base command's
            /// execution runs.
            /// </summary>
            public override void Execute()
            {
                form.DoSaveAs();

            }
        }



        public class CustomPrintPreviewCommand : PrintPreviewCommand
        {
            public CustomPrintPreviewCommand(ISpreadsheetControl control, SpreadsheetForm form)
                : base(control)

            {

            }


            protected override void ExecuteCore()
            {
                // A fresh printing system is created for each preview, so hidden commands do not
                // affect other previews.
                PrintingSystem printingSystem = new PrintingSystem();
                printingSystem.SetCommandVisibility(PrintingSystemCommand.ShowOptions, CommandVisibility.None);
                printingSystem.SetCommandVisibility(PrintingSystemCommand.PageSettings, CommandVisibility.None);
                printingSystem.SetCommandVisibility(PrintingSystemCommand.PrintSetup, CommandVisibility.None);

                PrintableComponentLink link = new PrintableComponentLink(printingSystem);
                // The as cast yields null if the control does not implement IPrintable.
                link.Component = this.Control as IPrintable;

                
                link.CreateDocument();
                // The control's LookAndFeel is passed so the preview matches the spreadsheet's
                // skin.
                link.ShowRibbonPreviewDialog((Control as SpreadsheetControl).LookAndFeel);



            }



        }


    }


}
