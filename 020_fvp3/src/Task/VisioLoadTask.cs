using System;

using Aspose.Diagram;
using fvp3.Data;
using fvp3.Helper;
using DevExpress.XtraEditors;
using Aspose.Diagram.Saving;

namespace fvp3.Task
{
    class VisioLoadTask : LoadTask
    {
        FileInfoGroup metadata;

        public VisioLoadTask(string inputPath, Object[] args) : base(inputPath, args)
        {
        }

        /// <summary>
        /// metadata is set only on success. On failure it stays null and the helper's error is
        /// copied.
        /// </summary>
        public override bool Execute()
        {
            // args[0] is the output directory and args[1] a FileType. A shorter array throws.
            String outputDir = (String)this.args[0];
            FileType type = (FileType)this.args[1];

            var visioHelper = new VisioHelper();
            var result = visioHelper.ConvertDiagramToPdf(this.inputPath, type, outputDir);
            if(result)
            {
                this.metadata = visioHelper.GetMetadata();
            }
            else
            {
                SetError(visioHelper.GetLastError());
            }
            return result;
        }

        /// <summary>
        /// FileInfoGroup of the metadata in the diagram, the diagram must be loaded first
        /// by Execute()
        /// </summary>
        /// <returns>The diagram metadata if the diagram was already loaded
        /// or null if not</returns>
        public FileInfoGroup GetDiagramMetadata()
        {
            return this.metadata;
        }
    }
}
