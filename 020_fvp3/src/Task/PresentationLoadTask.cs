using Aspose.Diagram;
using Aspose.Slides;
using fvp3.Data;
using fvp3.Helper;
using System;

namespace fvp3.Task
{
    /// <summary>
    /// Task used to convert and presentation file to a PDF to be displayed in viewer.
    /// </summary>
    class PresentationLoadTask : LoadTask
    {
        FileInfoGroup metadata;

        public PresentationLoadTask(string inputPath, Object[] args)
            : base(inputPath, args)
        {
        }

        public override bool Execute()
        {
            // The Slides licence is set on every run, before the conversion touches Aspose.Slides.
            new Aspose.Slides.License().SetLicense("Aspose.Total.lic");

            // An args array shorter than two throws here, and the exception is not caught inside
            // Execute.
            String outputDir = (String)this.args[0];
            FileType type = (FileType)this.args[1];

            var result = PresentationHelper.ConvertPresentationToPdf(this.inputPath, outputDir, true);
            // metadata is stored even when the conversion fails.
            this.metadata = result.Item3; // could be null, up to caller for now

            if (!result.Item1)
            {
                SetError(result.Item2);
            }

            return result.Item1;
        }

        /// <summary>
        /// FileInfoGroup of the metadata in the presentation, the presentation must be loaded first
        /// by Execute()
        /// </summary>
        /// <returns>The presentation metadata if the presentation was already loaded
        /// or null if not</returns>
        public FileInfoGroup GetPresentationMetadata()
        {
            return this.metadata;
        }
    }
}
