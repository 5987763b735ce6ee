// Stand-in for DevExpress.Utils.Commands (command UI state): only the members fvp3 uses.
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
}
