/*
 * Seven document targets, numbered from zero in declaration order, so Docx is 0.
 */
using Newtonsoft.Json;

namespace fvp3.Data.Batch
{
    /// <summary>
    /// Output format
    /// </summary>
    public enum TextConvertOption
    {
        Docx,
        Doc,
        Pdf,
        Odt,
        Rtf,
        Text,
        Html
    }
}
