// Stand-in for the data-source wizard customization API of DevExpress.DataAccess (wizard pages, page
// views, customization services) and its dashboard variant: plain types that hold the registrations;
// no wizard UI is rebuilt.
using System;
using System.Collections.Generic;

namespace DevExpress.DataAccess.Wizard
{
    public enum DataSourceType { Xpo }

    public interface IWizardRunnerContext { }
}

namespace DevExpress.DataAccess.Wizard.Model
{
    public interface IDataSourceModel
    {
        string DataSourceName { get; set; }
    }
}

namespace DevExpress.DataAccess.Wizard.Services
{
    public interface IDataSourceNameCreationService
    {
        string CreateName();
        bool ValidateName(string name);
    }
}

namespace DevExpress.Entity.ProjectModel
{
    public interface ISolutionTypesProvider { }
}

namespace DevExpress.DataAccess.Wizard.Views
{
    public interface IChooseDataSourceNamePageView
    {
        string DataSourceName { get; set; }
    }
    public interface IChooseDataSourceTypePageView
    {
        DevExpress.DataAccess.Wizard.DataSourceType DataSourceType { get; set; }
    }
}

namespace DevExpress.DataAccess.Wizard.Presenters
{
    using DevExpress.DataAccess.Wizard.Services;
    using DevExpress.DataAccess.Wizard.Views;

    public abstract partial class WizardPageBase<TModel>
    {
        public TModel Model { get; set; }
        public abstract Type GetNextPageType();
    }

    public partial class ChooseDataSourceNamePage<TModel> : WizardPageBase<TModel>
    {
        public ChooseDataSourceNamePage(IChooseDataSourceNamePageView view, IDataSourceNameCreationService dataSourceNameCreator) { View = view; NameCreator = dataSourceNameCreator; }
        public IChooseDataSourceNamePageView View { get; }
        protected IDataSourceNameCreationService NameCreator { get; }
        public override Type GetNextPageType() { return typeof(ChooseDataSourceTypePage<TModel>); }
    }

    public partial class ChooseDataSourceTypePage<TModel> : WizardPageBase<TModel>
    {
        /// <summary>
        /// Only the view is kept; the context, connections, solution types provider and options are
        /// discarded in this stub, unlike the DevExpress page, which keeps them.
        /// </summary>
        public ChooseDataSourceTypePage(IChooseDataSourceTypePageView view, DevExpress.DataAccess.Wizard.IWizardRunnerContext context, IEnumerable<DevExpress.DataAccess.Sql.SqlDataConnection> dataConnections, DevExpress.Entity.ProjectModel.ISolutionTypesProvider solutionTypesProvider, object options)
        { View = view; }
        public IChooseDataSourceTypePageView View { get; }
        public override Type GetNextPageType() { return typeof(ConnectionPropertiesPage<TModel>); }
    }

    public partial class ConnectionPropertiesPage<TModel> : WizardPageBase<TModel>
    {
        /// <summary>
        /// A fixed null ends the page chain here, while in DevExpress this page leads on to a
        /// further wizard page.
        /// </summary>
        public override Type GetNextPageType() { return null; }
    }
}

namespace DevExpress.DataAccess.UI.Wizard
{
    /// <summary>Page registrations of a wizard: the start page and which class stands for a page type.</summary>
    public interface IWizardCustomization<TModel>
    {
        Type StartPage { get; set; }
        void RegisterPage<TPageType, TPageInstance>() where TPageInstance : TPageType;
    }

    public interface IDataSourceWizardCustomizationService
    {
        void CustomizeDataSourceWizard(IWizardCustomization<DevExpress.DataAccess.Wizard.Model.DataSourceModel> tool);
    }
}

namespace DevExpress.DashboardCommon.DataSourceWizard
{
    public partial class DashboardDataSourceModel : DevExpress.DataAccess.Wizard.Model.DataSourceModel { }

    public partial class DashboardChooseDataSourceTypePage<TModel> : DevExpress.DataAccess.Wizard.Presenters.ChooseDataSourceTypePage<TModel>
    {
        public DashboardChooseDataSourceTypePage(DevExpress.DataAccess.Wizard.Views.IChooseDataSourceTypePageView view, DevExpress.DataAccess.Wizard.IWizardRunnerContext context, IEnumerable<DevExpress.DataAccess.Sql.SqlDataConnection> dataConnections, DevExpress.Entity.ProjectModel.ISolutionTypesProvider solutionTypesProvider, object options)
            : base(view, context, dataConnections, solutionTypesProvider, options) { }
    }
}

namespace DevExpress.DashboardWin.ServiceModel
{
    public interface IDashboardDataSourceWizardCustomization
    {
        void CustomizeDataSourceWizard(DevExpress.DataAccess.UI.Wizard.IWizardCustomization<DevExpress.DashboardCommon.DataSourceWizard.DashboardDataSourceModel> customization);
    }
}
