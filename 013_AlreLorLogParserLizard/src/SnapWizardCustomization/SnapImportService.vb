' Customizes the DevExpress data source wizard used by Snap by replacing two of its pages. The
' start page is set to a custom name page, and that page always moves on to the connection
' properties page. The generic data source type page is registered with a subclass. That subclass
' sends the XPO data source type straight to connection properties and leaves every other type to
' the base routing.
Imports System.Collections.Generic
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.UI.Wizard
Imports DevExpress.DataAccess.Wizard.Model
Imports DevExpress.DataAccess.Wizard.Presenters
Imports DevExpress.DataAccess.Wizard.Views
Imports DevExpress.Entity.ProjectModel
Imports DevExpress.Snap.Services
Imports DevExpress.DataAccess.Wizard
Imports DevExpress.DataAccess.Wizard.Services

Namespace SnapWizardCustomization
    Public Class SnapWizardCustomization
        Implements IDataSourceWizardCustomizationService

#Region "#region DataSourceWizardCustomization"
        Public Sub CustomizeDataSourceWizard(ByVal tool As IWizardCustomization(Of DataSourceModel)) Implements IDataSourceWizardCustomizationService.CustomizeDataSourceWizard
            ' The start page is given as the custom type and registered against itself, so the
            ' wizard builds this subclass rather than the stock name page.
            tool.StartPage = GetType(CustomChooseDataSourceNamePage)
            tool.RegisterPage(Of CustomChooseDataSourceNamePage, CustomChooseDataSourceNamePage)()
            ' Registering the subclass under the generic base page type means any request for the
            ' type page yields the custom routing below.
            tool.RegisterPage(Of ChooseDataSourceTypePage(Of DataSourceModel), CustomChooseDataSourceTypePage)()
        End Sub

#End Region
    End Class

    Friend Class CustomChooseDataSourceTypePage
        Inherits ChooseDataSourceTypePage(Of DataSourceModel)

        Public Sub New(ByVal view As IChooseDataSourceTypePageView, ByVal context As IWizardRunnerContext, ByVal dataConnections As IEnumerable(Of SqlDataConnection), ByVal solutionTypesProvider As ISolutionTypesProvider, ByVal options As SqlWizardOptions)
            MyBase.New(view, context, dataConnections, solutionTypesProvider, options)
        End Sub

        Public Overrides Function GetNextPageType() As Type
            ' When XPO is chosen, the pages the base class would show next are skipped and the
            ' flow goes straight to connection properties.
            If Me.View.DataSourceType = DataSourceType.Xpo Then
                Return GetType(ConnectionPropertiesPage(Of DataSourceModel))
            End If

            Return MyBase.GetNextPageType()
        End Function
    End Class

    Friend Class CustomChooseDataSourceNamePage
        Inherits ChooseDataSourceNamePage(Of DataSourceModel)

        Public Sub New(ByVal view As IChooseDataSourceNamePageView, ByVal dataSourceNameCreator As IDataSourceNameCreationService)
            MyBase.New(view, dataSourceNameCreator)
        End Sub

        Public Overrides Function GetNextPageType() As Type
            ' The next page is always connection properties, whatever the view holds.
            Return GetType(ConnectionPropertiesPage(Of DataSourceModel))
        End Function
    End Class
End Namespace
