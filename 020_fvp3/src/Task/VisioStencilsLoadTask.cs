/*
 * Renders each master of a Visio file to its own PNG in the output directory given as args[0],
 * then keeps the document's metadata. Execute runs generateStencilsImages and reports success by
 * whether metadata was set, so a load failure or a cancellation returns false. Each master is
 * copied into a new one-page diagram, scaled to fit a 1 x 1 box and centred, and the page is
 * resized to the shape before the image is saved.
 */
using System;

using Aspose.Diagram;
using fvp3.Data;
using fvp3.Helper;

namespace fvp3.Task
{
    public class VisioStencilsLoadTask : LoadTask
    {
        FileInfoGroup metadata;

        public VisioStencilsLoadTask(string inputPath, Object[] args)
            : base(inputPath, args)
        {
        }

        public FileInfoGroup GetStencilsMetadata()
        {
            return this.metadata;
        }

        /// <summary>
        /// Returns false when loading fails or the run is cancelled. The reason of a load failure is
        /// reported through GetError, and failures of single masters are not reported at all.
        /// </summary>
        public override bool Execute()
        {
            this.generateStencilsImages(this.inputPath, (String)this.args[0]);
            return this.metadata != null;
        }

        public void generateStencilsImages(string inputPath, string outputDir)
        {
            Diagram diagram;
            try
            {
                // A load exception is caught and its message stored through SetError; Execute then
                // returns false because metadata stays null.
                diagram = new Diagram(inputPath);
                if (diagram == null)
                {
                    SetError(Resources.strings.VisioStencilsErrorLoad2);
                    return;
                }
            }
            catch (Exception e)
            {
                SetError(Resources.strings.LoadException + ": " + e.Message);
                return;
            }

            int masterCount = 0;
            foreach (Master master in diagram.Masters)
            {
                // Cancel is checked before each master. Returning here skips the metadata step, so
                // Execute reports false even when some PNGs were already written.
                if (cancel)
                {
                    return;
                }

                try
                {
                    masterCount++;
                    // Invalid file-name characters become spaces, so two masters whose names
                    // differ only in those characters map to the same file name.
                    String fileName = outputDir + @"\" + this.getSafeFilename(master.Name) + ".png";

                    Diagram nd = new Diagram();
                    nd.AddMaster(diagram, master.Name);
                    var p = nd.Pages[0];
                    p.BackPage = null;

                    // choose shape to set size ...
                    long shapeId = nd.AddShape(0, 0, master.Name, 0);
                    var s = p.Shapes.GetShape(shapeId);

                    // get new values
                    double width = 0;
                    double height = 0;
                    // A 1 x 1 limit only ever shrinks a shape. For example, a 2 x 0.5 shape scales
                    // by min(0.5, 2) = 0.5 to 1 x 0.25, while a 0.4 x 0.3 shape keeps its size.
                    this.fitToBox(s.XForm.Width.Value, s.XForm.Height.Value, 1, 1, out width, out height);

                    // set new values
                    s.SetWidth(width);
                    s.SetHeight(height);

                    // save-values to create image with
                    double ow = s.XForm.Width.Value;
                    // The scaled size is read back from the shape, and the shape's image size and
                    // page size below are set from these values, not from the requested 1 x 1 box.
                    double oh = s.XForm.Height.Value;

                    // move to the middle
                    s.MoveTo(ow * 0.5, oh * 0.5);

                    // NOTE: This is confusing, but we must write out the values
                    // in the actual pixel size (there is no good reason why),
                    // we cannot simply use the config size
                    s.Foreign.ImgWidth.Value = ow;
                    s.Foreign.ImgHeight.Value = oh;

                    p.PageSheet.PageProps.PageWidth.Value = ow;
                    p.PageSheet.PageProps.PageHeight.Value = oh;

                    Aspose.Diagram.Saving.ImageSaveOptions iso
                        = new Aspose.Diagram.Saving.ImageSaveOptions(Aspose.Diagram.SaveFileFormat.PNG);
                    iso.PageCount = 1;
                    iso.PageIndex = 0;
                    nd.Save(fileName, iso);
                }
                catch (Exception)
                {
                    // just skip the master
                    continue;
                }
            }

            // save metadata
            this.metadata = fvp3.Helper.VisioHelper.GetMetadata(diagram);
        }

        private string getSafeFilename(string filename)
        {
            // Splitting on invalid characters and joining with a space turns "a/b" into "a b";
            // consecutive invalid characters each leave a space, so "a:?b" becomes "a  b".
            return string.Join(" ", filename.Split(System.IO.Path.GetInvalidFileNameChars()));
        }

        /// <summary>
        /// A limit of -1 leaves that axis unconstrained. The smaller ratio wins and is applied only
        /// when it is below 1; for example, a 4 x 2 shape in a 1 x 1 box gives ratios 0.25 and 0.5,
        /// so the scale is 0.25 and the result is 1 x 0.5.
        /// </summary>
        private void fitToBox(double width, double height, double maxWidth, double maxHeight, out double outWidth, out double outHeight)
        {
            double fitw;
            if (maxWidth == -1)
            {
                fitw = 1f;
            }
            else
            {
                fitw = 1d * maxWidth / width;
            }

            double fith;
            if (maxHeight == -1)
            {
                fith = 1f;
            }
            else
            {
                fith = 1d * maxHeight / height;
            }

            double scale;
            if (fitw < fith)
            {
                scale = fitw;
            }
            else
            {
                scale = fith;
            }

            double nw = width;
            double nh = height;

            if (scale < 1)
            {
                nw = scale * width;
                nh = scale * height;
            }

            outWidth = nw;
            outHeight = nh;
        }
    }
}
