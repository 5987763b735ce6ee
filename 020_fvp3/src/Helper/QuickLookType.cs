/*
 * Quick-look preview kinds: PDF, JPEG, or None.
 */
namespace fvp3.Helper
{
    public enum QuickLookType
    {
        Pdf,
        Jpeg,
        None
    }
}
