/*
 * Replaces the rich edit control's save, save-as and print-preview commands with versions routed
 * through the owning RichEditForm, and hands every other command id to the wrapped factory. The
 * save command sets the form's documentSaveInProgress flag, lets form.DoSave decide whether to go
 * on, runs the control's own save and then refreshes the form's title and file info. The save-as
 * command hands the whole job to form.DoSaveAs. Print preview builds its own printing system with
 * the options, page settings and print setup commands hidden.
 */
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.Commands;
using DevExpress.XtraRichEdit.Resources;
using DevExpress.Utils.Commands;
using DevExpress.XtraRichEdit.Services;
using fvp3.Forms;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrintingLinks;

namespace fvp3.Helper
{
    public class CustomRichEditCommandFactoryService : IRichEditCommandFactoryService
    {
        /// <summary>
        /// Previous factory; every id not matched in CreateCommand is resolved by it, so it must
        /// not be null.
        /// </summary>
        readonly IRichEditCommandFactoryService service;
        readonly RichEditControl control;
        RichEditForm form;


        public CustomRichEditCommandFactoryService(RichEditControl control, IRichEditCommandFactoryService service, RichEditForm form)
        {
            this.control = control;
            this.service = service;
            this.form = form;
        }


        public RichEditCommand CreateCommand(RichEditCommandId id)
        {
            // Each call builds a new command instance for the matched id.
            if (id == RichEditCommandId.FileSave)
                return new CustomSaveDocumentCommand(this.control, form);
            if (id == RichEditCommandId.FileSaveAs)
                return new CustomSaveDocumentAsCommand(this.control, form);
            if (id==RichEditCommandId.PrintPreview)
                return new CustomPrintPreviewCommand(control);


            return service.CreateCommand(id);
        }


    }



    public class CustomSaveDocumentCommand : SaveDocumentCommand
    {
        RichEditForm form;

        public CustomSaveDocumentCommand(DevExpress.XtraRichEdit.IRichEditControl control, RichEditForm richEditForm)
            : base(control)
        {
            form = richEditForm;
        }


        protected override void UpdateUIStateCore(ICommandUIState state)
        {
            // The base sets the enabled state first, so the form receives the value for this
            // update rather than a stale one.
            base.UpdateUIStateCore(state);


            form.SaveButtonStateUpdated(state.Enabled);

        }



        protected override void ExecuteCore()
        {
            // The flag stays true while DoSave and the base save run, and is cleared whether or
            // not DoSave allowed the save.
            form.documentSaveInProgress = true;

            // When DoSave returns false, both the save and the title and file-info refresh are
            // skipped.
            if (form.DoSave())
            {
                base.ExecuteCore();
                // This runs after the base save so the title and file info show the state after
                // writing.
                form.Text = form.GetCurrentFileName();
                form.UpdateFileInfo();
            }

            form.documentSaveInProgress = false;
        }
    }


    public class CustomSaveDocumentAsCommand : SaveDocumentAsCommand
    {
        RichEditForm form;

        public CustomSaveDocumentAsCommand(DevExpress.XtraRichEdit.IRichEditControl control, RichEditForm richEditForm)
            : base(control)
        {
            form = richEditForm;
        }


        protected override void UpdateUIStateCore(ICommandUIState state)
        {
            // Only the base state update runs; unlike the save command, the form's save button is
            // not notified here.
            base.UpdateUIStateCore(state);

        }


        protected override void ExecuteCore()
        {
            // The base ExecuteCore is not called, so the control's own save-as step does not run.
            form.DoSaveAs();


        }


    }


    public class CustomPrintPreviewCommand : PrintPreviewCommand
    {
        public CustomPrintPreviewCommand(DevExpress.XtraRichEdit.IRichEditControl control)
            : base(control)

        {
            
        }


        protected override void ExecuteCore()
        {
            PrintingSystem printingSystem = new PrintingSystem();
            printingSystem.SetCommandVisibility(PrintingSystemCommand.ShowOptions, CommandVisibility.None);
            printingSystem.SetCommandVisibility(PrintingSystemCommand.PageSettings, CommandVisibility.None);
            printingSystem.SetCommandVisibility(PrintingSystemCommand.PrintSetup, CommandVisibility.None);

            PrintableComponentLink link = new PrintableComponentLink(printingSystem);
            // The as cast yields null if the control does not implement IPrintable.
            link.Component = this.Control as IPrintable;


            link.CreateDocument();
            // The control's LookAndFeel is passed so the preview dialog uses the same skin as the
            // editor.
            link.ShowRibbonPreviewDialog((Control as RichEditControl).LookAndFeel);



        }



    }



}
