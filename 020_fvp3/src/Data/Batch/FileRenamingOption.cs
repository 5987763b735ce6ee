/*
 * Two renaming modes, Counter and AddReplace, for batch output names.
 */
using Newtonsoft.Json;

namespace fvp3.Data.Batch
{
    public enum FileRenamingOption
    {
        Counter,
        AddReplace
    }
}
