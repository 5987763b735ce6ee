/*
 * A LoadTask whose Execute constructs a RichEditForm and reports success; it sets no error and
 * does not read its args.
 */
using fvp3.Helper;
using fvp3.Forms;
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace fvp3.Task
{
    public class RichEditLoadTask : LoadTask
    {
        public RichEditLoadTask(string inputPath, Object[] args) 
            : base(inputPath, args)
        {
        }

        public override bool Execute()
        {
            var form = new RichEditForm();
            return true;
        }
    }
}
