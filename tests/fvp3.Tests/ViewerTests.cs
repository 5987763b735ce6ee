/*
 * Tests of single viewers opened directly, without the main window. The rich-text viewer loads a
 * text file and reports through the open callback, and the image viewer refuses a file that is not
 * a picture. The test class is its own callback target, so the callback's arguments land in its
 * fields for the asserts.
 */
using System.IO;
using System.Windows.Forms;
using fvp3.Data;
using fvp3.Forms;
using Xunit;

namespace fvp3.Tests
{
    public class ViewerTests : IFileOpenedCallbacks
    {
        private Form openedForm;
        /// <summary>
        /// Starts true so that a false value proves the callback ran and reported no error.
        /// </summary>
        private bool openedWithError = true;

        public void FileOpenedCallback(Form form, string filePath, FileType fileType, bool error)
        {
            openedForm = form;
            openedWithError = error;
        }

        [Fact]
        public void TextDocument_OpensInTheEditorAndReportsBack()
        {
            MainFormTests.UseDefaults();
            // Adding .txt gives a path different from the empty temp file just created.
            string path = Path.GetTempFileName() + ".txt";
            File.WriteAllText(path, "first line");
            using (var form = new RichEditForm())
            {
                form.SetFileOpenCallbacks(this);
                Assert.Equal(FileOpenResult.True, form.OpenFile(path, FileType.txt));
                Assert.Same(form, openedForm);
                Assert.False(openedWithError);
                Assert.Equal("first line", form.GetRichEditControl().Text);
                // Loading the file does not count as a modification.
                Assert.False(form.IsModified());
            }
            File.Delete(path);
        }

        [Fact]
        public void UnreadableImage_IsNotOpened()
        {
            MainFormTests.UseDefaults();
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "not a picture");
            using (var form = new ImageForm())
            {
                // Text content opened with the png type gives False rather than an exception.
                Assert.Equal(FileOpenResult.False, form.OpenFile(path, FileType.png));
            }
            File.Delete(path);
        }
    }
}
