/*
 * Composes toolbar-style images with System.Drawing: one method overlays a half-size copy of a
 * second image on the lower-right quarter of a copy of the first, and the other lays a list of
 * images side by side in one strip. Both return a new image that the caller owns, and both dispose
 * any partial result before rethrowing on failure.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace AlreLor.Imageing
{
    public class ImageHelpers
    {
        private ImageHelpers()
        {


        }

        public static Image CombineImagesForToolbarButtons(Image mainImage, Image imageToCombine)
        {
            Image image = null;
            Image resized=null;
            try
            {
                int width = mainImage.Width;
                int height = mainImage.Height;

                // Cloning leaves the caller's main image unchanged, because the overlay is drawn
                // only on the copy.
                image = (Image)mainImage.Clone();
                
                // For a 32x32 main image, the overlay is scaled to 16x16 and drawn at (16,16), so
                // it covers the lower-right quarter.
                resized = new Bitmap(imageToCombine, width / 2, height / 2);

                using (Graphics g = Graphics.FromImage(image))
                {
                    g.DrawImage(resized, new Point(width / 2, height / 2));
                }

                resized.Dispose();

                return image;

         
            }
            catch (Exception ex)
            {
                if (image != null) image.Dispose();
                if (resized != null) resized.Dispose();
                throw ex;
            }
            finally
            {
                
            }
        }

        public static Image CombineImages(List<Image> images)
        {
            Image image = null;

            try
            {
                int width = 0;
                int height = 0;

                foreach (Image source in images)
                {
                    width += source.Width;
                    // The strip is as wide as all the images together and as tall as the tallest
                    // one; for example, images of 16x16 and 24x20 give a 40x20 result.
                    height = source.Height > height ? source.Height : height;
                }

                image = new Bitmap(width, height);

               
                using (Graphics g = Graphics.FromImage(image))
                {
                    // Clearing to transparent keeps the area below shorter images see-through.
                    g.Clear(Color.Transparent);

                    int offset = 0;

                    // This loop casts each element to Bitmap, so every list entry must be a
                    // Bitmap; each one is drawn at its own size, left to right, starting where the
                    // previous one ended.
                    foreach (Bitmap source in images)
                    {
                       
                        g.DrawImage(source, new Rectangle(offset, 0, source.Width, source.Height));
                        offset += source.Width;
                    }
                }

                return image;

            }
            catch (Exception ex)
            {
                if (image != null) image.Dispose();
                throw ex;
            }
            finally
            {

            }
            
        }
    }
}
