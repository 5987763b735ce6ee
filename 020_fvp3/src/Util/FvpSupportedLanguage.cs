/*
 * Supported languages with explicit int values 0 to 7, so reordering the declarations keeps each
 * number.
 */
namespace fvp3.Util
{
    public enum FvpSupportedLanguage : int
    {
        English = 0,
        German = 1,
        French = 2,
        Spanish = 3,
        Italian = 4,
        Czech = 5,
        Polish = 6,
        Japanese = 7
    }
}
