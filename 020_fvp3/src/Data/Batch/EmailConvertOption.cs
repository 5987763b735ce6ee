/*
 * Three email output formats: Msg, Eml or plain text.
 */
using Newtonsoft.Json;

namespace fvp3.Data.Batch
{
    public enum EmailConvertOption
    {
        Msg,
        Eml,
        Text
    }
}
