/*
 * Wraps the PDFium library for loading a PDF and exporting it as page images, plain text or a
 * page-range copy. An instance holds one open document in doc: a Load method must succeed before
 * GetPageCount or the instance SplitDocument, and CloseDocument disposes it and clears the field.
 * The static exports take any PdfDocument, such as the one from GetPdfDocument. Failures come back
 * as a PdfResult or a message string rather than as exceptions, except in GetPageCount and
 * SplitDocument.
 */
using Patagames.Pdf;
using Patagames.Pdf.Enums;
using Patagames.Pdf.Net;
using System;
using System.Drawing.Imaging;

namespace fvp3.Helper {
    class PdfiumHelper {
        public const string PDFIUM_LICENSE_KEY = "YOUR-PDFIUM-LICENSE-KEY";

        public enum PdfResult {
            OK,
            InvalidPassword,
            InvalidPdfFile,
            OtherException
        }

        /// <summary>
        /// Initializes the library with the license key on every construction, before any document
        /// call on this instance.
        /// </summary>
        public PdfiumHelper() {
            PdfCommon.Initialize(PDFIUM_LICENSE_KEY);
        }

        PdfDocument doc = null;

        public PdfDocument GetPdfDocument() {
            return this.doc;
        }

        public PdfResult LoadDocument(string filePath) {
            return LoadDocumentWithPassword(filePath, null);
        }

        /// <summary>
        /// Maps the library's password and format exceptions to their own codes and anything else
        /// to OtherException. On failure doc keeps whatever it held before.
        /// </summary>
        public PdfResult LoadDocumentWithPassword(String filePath, String password) {
            try {
                doc = PdfDocument.Load(filePath, password: password);
            } catch(Patagames.Pdf.Net.Exceptions.InvalidPasswordException) {
                return PdfResult.InvalidPassword;
            } catch(Patagames.Pdf.Net.Exceptions.BadFormatException) {
                return PdfResult.InvalidPdfFile;
            } catch(Exception) {
                return PdfResult.OtherException;
            }
            return PdfResult.OK;
        }

        public void CloseDocument() {
            if(doc != null && !doc.IsDisposed) {
                doc.Dispose();
            }
            doc = null;
        }

        public int GetPageCount() {
            return doc.Pages.Count;
        }

        public void SplitDocument(String outputPath, int startPage, int endPage) {
            SplitDocument(this.doc, outputPath, startPage, endPage);
        }

        /// <summary>
        /// Renders at 72 dpi, which SavePageToImage treats as one pixel per PDF point.
        /// </summary>
        public static String SavePageAsPng(PdfDocument doc, int page, String outputPath) {
            return SavePageAsPng(doc, page, outputPath, 72);
        }

        public static String SavePageAsJpeg(PdfDocument doc, int page, String outputPath) {
            return SavePageAsJpeg(doc, page, outputPath, 72);
        }

        public static String SavePageAsPng(PdfDocument doc, int page, String outputPath, int dpi) {
            return SavePageToImage(doc, page, outputPath, ImageFormat.Png, dpi);
        }

        public static String SavePageAsJpeg(PdfDocument doc, int page, String outputPath, int dpi) {
            return SavePageToImage(doc, page, outputPath, ImageFormat.Jpeg, dpi);
        }

        /// <summary>
        /// pageNumber is used directly as the index into doc.Pages. Returns an empty string on
        /// success or the exception message on failure.
        /// </summary>
        private static String SavePageToImage(PdfDocument doc, int pageNumber, String outputPath, System.Drawing.Imaging.ImageFormat imageFormat, int dpi) {
            try {
                PdfPage page = doc.Pages[pageNumber];
                // PDF sizes are in points of 1/72 inch, so dpi over 72 is the pixel scale; a
                // 612x792 page at 144 dpi renders at 1224x1584. Page sizes are truncated to int
                // before scaling.
                double dpiScalar = dpi / 72.0;
                int width = (int)Math.Round(dpiScalar * (int)page.Width);
                int height = (int)Math.Round(dpiScalar * (int)page.Height);
                using(PdfBitmap bitmap = new PdfBitmap(width, height, true)) {
                    // The bitmap has an alpha channel, so it is filled white first and areas the
                    // page leaves unpainted come out white; FPDF_ANNOT also draws annotations.
                    bitmap.FillRect(0, 0, width, height, FS_COLOR.White);
                    page.Render(bitmap, 0, 0, width, height, PageRotate.Normal, RenderFlags.FPDF_ANNOT);
                    bitmap.Image.Save(outputPath, imageFormat);
                }
            } catch(Exception e) {
                return e.Message;
            }
            return "";
        }

        /// <summary>
        /// Writes every page's text back to back with no separator. Returns null on success, unlike
        /// the image exports which return an empty string; the writer is closed in finally on both
        /// paths.
        /// </summary>
        public static String SaveAsTextFile(PdfDocument doc, String outputPath) {
            String ret = null;
            System.IO.StreamWriter sw = null;
            try {
                sw = new System.IO.StreamWriter(outputPath);
                foreach(PdfPage page in doc.Pages) {
                    int countChars = page.Text.CountChars;
                    string pageText = page.Text.GetText(0, countChars);
                    sw.Write(pageText);
                }
            } catch(Exception e) {
                ret = e.Message;
            } finally {
                if(sw != null) {
                    sw.Close();
                }
            }
            return ret;
        }

        /// <summary>
        /// Copies the pages named by the range string, such as 3-5 for startPage 3 and endPage 5,
        /// into a new document at index 0 and saves it.
        /// </summary>
        public static void SplitDocument(PdfDocument doc, String outputPath, int startPage, int endPage) {
            using(PdfDocument outDoc = PdfDocument.CreateNew()) {
                outDoc.Pages.ImportPages(doc, (startPage + "-" + endPage), 0);
                outDoc.Save(outputPath, SaveFlags.Incremental, 0);
            }
        }
    }
}
