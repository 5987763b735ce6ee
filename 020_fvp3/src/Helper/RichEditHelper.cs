using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.Services;
using fvp3.Forms;

namespace fvp3.Helper
{
    public static class RichEditHelper
    {
        /// <summary>Puts the viewer's save, save-as and print-preview commands in place of the control's own.</summary>
        public static void SetNewCommandFactory(RichEditControl control, RichEditForm form)
        {
            var curService = (IRichEditCommandFactoryService)control.GetService(typeof(IRichEditCommandFactoryService));
            control.ReplaceService<IRichEditCommandFactoryService>(new CustomRichEditCommandFactoryService(control, curService, form));
        }
    }
}
