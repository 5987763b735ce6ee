/*
 * Licensing state: trial, expired or registered.
 */
namespace fvp3
{
    public enum LicenseState
    {
        Trial,
        Expired,
        Registered
    }
}
