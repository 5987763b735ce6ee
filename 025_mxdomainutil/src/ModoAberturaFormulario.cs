/*
 * Lists how a form can be opened: normal, modal or MDI child.
 */
namespace mx_domain_util
{
    public enum ModoAberturaFormulario
    {
        Normal,
        Modal,
        MdiChild
    }
}
