/*
 * Categories a file type can fall into; Unknown is 0, and NoneSelected is -1, outside the regular
 * range.
 */
namespace fvp3.Data
{
    public enum FileTypeCategory
    {
        Unknown,
        Pdf,
        Text,
        Web,
        Spreadsheet,
        Audio,
        Video,
        CameraRaw,
        Image,
        Archive,
        Source,
        Email,
        MsProject,
        Presentation,
        Visio,
        Custom,
        NoneSelected = -1
    }
}
