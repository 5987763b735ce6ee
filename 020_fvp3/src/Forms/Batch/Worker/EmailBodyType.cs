/*
 * Three formats an email body can take: HTML, RTF or plain text.
 */
using fvp3.Data;

namespace fvp3.Forms.Batch.Worker
{
    public enum EmailBodyType
    {
        Html,
        Rtf,
        Txt
    }
}
