/*
 * Resize modes and the four quarter-turn rotation choices for batch images.
 */
namespace fvp3.Data.Batch
{
    public enum ImageResizeOption
    {
        None,
        Percentage,
        LongestSide,
        ShortestSide,
        AbsoluteSize,
        FixedWH,
        MaxWH
    }

    public enum ImageRotateOption
    {
        Rotate0,
        Rotate90,
        Rotate180,
        Rotate270
    }
}
