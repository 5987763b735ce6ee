using DevExpress.XtraSplashScreen;

namespace FormModeler_Dotnet
{
    /// <summary>Wait form shown while a dialog loads.</summary>
    public partial class LoadingForm : WaitForm
    {
    }
}
