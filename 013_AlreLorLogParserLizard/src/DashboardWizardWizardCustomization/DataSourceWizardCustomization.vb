' Hooks for customizing the dashboard's data source wizard. DataSourceWizardCustomization
' implements the customization interface with an empty method, so the wizard keeps its default
' pages. CustomChooseDataSourceNamePage is a name-entry page whose next step is always the
' dashboard's data source type page, whatever was entered.
Imports DevExpress.DashboardCommon
Imports DevExpress.DashboardCommon.DataSourceWizard
Imports DevExpress.DataAccess.UI.Wizard
Imports DevExpress.DataAccess.Wizard
Imports DevExpress.DataAccess.Wizard.Model
Imports DevExpress.DataAccess.Wizard.Presenters
Imports DevExpress.DataAccess.Wizard.Services
Imports DevExpress.DataAccess.Wizard.Views
Imports DevExpress.DashboardWin.ServiceModel


Namespace DashboardWizardWizardCustomization

Public Class DataSourceWizardCustomization


    Implements IDashboardDataSourceWizardCustomization

    Sub CustomizeDataSourceWizard(customization As IWizardCustomization(Of DashboardDataSourceModel)) Implements IDashboardDataSourceWizardCustomization.CustomizeDataSourceWizard

    End Sub

End Class

Public Class CustomChooseDataSourceNamePage(Of TModel As IDataSourceModel)

    Inherits ChooseDataSourceNamePage(Of DashboardDataSourceModel)

    ''' <summary>
    ''' Passes the view and the name creation service straight to the base page.
    ''' </summary>
    Public Sub New(view As IChooseDataSourceNamePageView, dataSourceNameCreator As IDataSourceNameCreationService)
        MyBase.New(view, dataSourceNameCreator)
    End Sub

    Public Overrides Function GetNextPageType() As Type
        Return GetType(DashboardChooseDataSourceTypePage(Of DashboardDataSourceModel))
    End Function

End Class
End Namespace
