using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;

namespace fvp3.Controls
{
    /// <summary>A flat button drawn without a border.</summary>
    public class BorderlessButton : SimpleButton
    {
        public BorderlessButton()
        {
            ButtonStyle = BorderStyles.NoBorder;
        }
    }
}
