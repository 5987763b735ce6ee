/*
 * Computes target pixel sizes for resizing an image under five modes: a percentage, a fixed width
 * or height, a longest-side limit, a shortest-side target and a bounding box. Each static method
 * takes the source width and height and writes its result through two out parameters, with no
 * shared state. Apart from the percentage mode, a value of -1 means no limit and leaves the source
 * size, and most results are floored at one pixel.
 */
using System;

namespace fvp3.Helper {
    public class ImageResizeHelper {
        /// <summary>
        /// Clamps percentage to 0..100 first, so 150 acts as 100 and 0 yields 1x1 through the
        /// floor. Math.Round rounds halves to even: 50 percent of 801x600 gives 400.5, which
        /// becomes 400, so the result is 400x300.
        /// </summary>
        public static void GetPercentageDims(int percentage, int width, int height, out int outWidth, out int outHeight) {
            double ratio = Math.Min(Math.Max(percentage, 0), 100) / 100.0;
            outWidth = (int)Math.Max(Math.Round(ratio * width), 1);
            outHeight = (int)Math.Max(Math.Round(ratio * height), 1);
        }

        /// <summary>
        /// Sets the chosen side to value and scales the other by the same ratio to keep the aspect
        /// ratio; for 800x600 with fixWidth and value 400, height becomes 600 * 400 / 800 = 300.
        /// The floor of 1 is applied before rounding and only to the derived side.
        /// </summary>
        public static void GetFixedWidthHeightDims(bool fixWidth, int value, int width, int height, out int outWidth, out int outHeight) {
            if(value == -1) {
                outWidth = width;
                outHeight = height;
                return;
            }

            if(fixWidth) {
                outWidth = value;
                double scalar = 1.0 * height * (1.0 * value / (1.0 * width));
                int heightVal = (int)Math.Round(Math.Max(1, scalar));
                outHeight = heightVal;
            } else {
                outHeight = value;
                double scalar = 1.0 * width * (1.0 * value / (1.0 * height));
                int widthVal = (int)Math.Round(Math.Max(1, scalar));
                outWidth = widthVal;
            }
        }

        /// <summary>
        /// Shrinks by the smaller of the two ratios so the longer side fits; 400x200 with 300 gives
        /// ratios 0.75 and 1.5 and yields 300x150. Ratios of 1 or more leave the size unchanged
        /// here.
        /// </summary>
        public static void GetLongestSideDims(bool allowEnlargement, int width, int height, int longestSide, out int outWidth, out int outHeight) {
            if(longestSide == -1) {
                outWidth = width;
                outHeight = height;
                return;
            }

            double widthScalar = 1.0 * longestSide / (1.0 * width);
            double heightScalar = 1.0 * longestSide / (1.0 * height);
            double usedScalar = 1.0;
            if(widthScalar < heightScalar) {
                usedScalar = widthScalar;
            } else {
                usedScalar = heightScalar;
            }
            outWidth = width;
            outHeight = height;
            if(usedScalar < 1.0) {
                outWidth = (int)Math.Round(usedScalar * width);
                outHeight = (int)Math.Round(usedScalar * height);
            }
            // Enlarging needs longestSide to exceed both sides, so both ratios are above 1 and the
            // one nearer 1 is the smaller; 200x100 with 400 gives ratios 2 and 4 and yields
            // 400x200.
            if(allowEnlargement) {
                if(longestSide > width && longestSide > height) {
                    double widthDiff = Math.Abs(1.0 - widthScalar);
                    double heightDiff = Math.Abs(1.0 - heightScalar);
                    if(widthDiff < heightDiff) {
                        usedScalar = widthScalar;
                    } else {
                        usedScalar = heightScalar;
                    }
                    outWidth = (int)Math.Round(usedScalar * width);
                    outHeight = (int)Math.Round(usedScalar * height);
                }
            }
            outWidth = Math.Max(outWidth, 1);
            outHeight = Math.Max(outHeight, 1);
        }

        /// <summary>
        /// Uses the larger ratio so the shorter side lands on shortestSide; 400x200 with 100 gives
        /// ratios 0.25 and 0.5 and yields 200x100.
        /// </summary>
        public static void GetShortestSideDims(bool allowEnlargement, int width, int height, int shortestSide, out int outWidth, out int outHeight) {
            if(shortestSide == -1) {
                outWidth = width;
                outHeight = height;
                return;
            }

            double widthScalar = 1.0 * shortestSide / (1.0 * width);
            double heightScalar = 1.0 * shortestSide / (1.0 * height);
            double usedScalar = 1.0;
            if(widthScalar > heightScalar) {
                usedScalar = widthScalar;
            } else {
                usedScalar = heightScalar;
            }
            outWidth = width;
            outHeight = height;
            if(usedScalar < 1.0) {
                outWidth = (int)Math.Round(usedScalar * width);
                outHeight = (int)Math.Round(usedScalar * height);
            }
            // Applies once shortestSide exceeds either side; 400x200 with 300 keeps 400x200 in the
            // step above because 1.5 is not below 1, and this step yields 600x300.
            if(allowEnlargement) {
                if(shortestSide > width || shortestSide > height) {
                    if(widthScalar > heightScalar) {
                        usedScalar = widthScalar;
                    } else {
                        usedScalar = heightScalar;
                    }
                    outWidth = (int)Math.Round(usedScalar * width);
                    outHeight = (int)Math.Round(usedScalar * height);
                }
            }
            outWidth = Math.Max(outWidth, 1);
            outHeight = Math.Max(outHeight, 1);
        }

        /// <summary>
        /// Fits inside maxWidth by maxHeight and only ever shrinks; -1 sets that axis's ratio to 1.
        /// For 1000x500 within 400x400 the ratios are 0.4 and 0.8, so 0.4 gives 400x200.
        /// </summary>
        public static void GetMaxWidthAndHeightDims(int width, int height, int maxWidth, int maxHeight, out int outWidth, out int outHeight) {
            outWidth = width;
            outHeight = height;

            double widthScalar;
            if(maxWidth == -1) {
                widthScalar = 1.0;
            } else {
                widthScalar = 1.0 * maxWidth / (1.0 * width);
            }

            double heightScalar;
            if(maxHeight == -1) {
                heightScalar = 1.0;
            } else {
                heightScalar = 1.0 * maxHeight / (1.0 * height);
            }

            double usedScalar;
            if(widthScalar < heightScalar) {
                usedScalar = widthScalar;
            } else {
                usedScalar = heightScalar;
            }

            int newOutWidth = width;
            int newOutHeight = height;
            if(usedScalar < 1.0) {
                newOutWidth = (int)Math.Round(usedScalar * width);
                newOutHeight = (int)Math.Round(usedScalar * height);
            }
            newOutWidth = Math.Max(newOutWidth, 1);
            newOutHeight = Math.Max(newOutHeight, 1);

            outWidth = newOutWidth;
            outHeight = newOutHeight;
        }
    }
}
