// Stand-in for DevExpress.Utils.Commands (command UI state, the commands' base): only the members fvp3 uses.
namespace DevExpress.Utils.Commands
{
    public partial interface ICommandUIState
    {
        bool Enabled { get; set; }
        bool Visible { get; set; }
        bool Checked { get; set; }
    }

    public partial class DefaultCommandUIState : ICommandUIState
    {
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool Checked { get; set; }
    }

    /// <summary>The base of the editors' commands (rich edit, spreadsheet).</summary>
    public abstract partial class Command
    {
        /// <summary>Runs the command when its UI state says it is enabled.</summary>
        public virtual void Execute()
        {
            var state = new DefaultCommandUIState();
            UpdateUIStateCore(state);
            if (state.Enabled) ExecuteCore();
        }

        protected virtual void ExecuteCore() { }

        protected virtual void UpdateUIStateCore(ICommandUIState state) { }
    }
}
