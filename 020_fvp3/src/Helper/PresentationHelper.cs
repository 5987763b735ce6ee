/*
 * Converts slide presentations to PDF through Aspose.Slides, either whole with optional document
 * metadata or limited to a slide range. Each public call applies the license file first, then
 * loads the presentation, saves it as PDF and reports the outcome as a tuple whose bool marks
 * success and whose string holds an error message, empty on success. GetMetadata gathers document
 * properties into a FileInfoGroup of localized label and value pairs, with dates formatted by
 * GetDateString.
 */
using fvp3.Data;
using fvp3.Resources;
using fvp3.Util;
using System;
using Aspose.Slides;
using Aspose.Slides.Export;

namespace fvp3.Helper {
    public class PresentationHelper {
        private static void initializeLicense() {
            License license = new License();
            license.SetLicense("Aspose.Total.lic");
        }

        /// <summary>
        /// Load and save failures are caught separately and reported as the exception type name,
        /// followed by its message when it has one. Metadata is read only after the PDF is saved,
        /// so a metadata failure reports the whole call as failed.
        /// </summary>
        public static Tuple<bool, String, FileInfoGroup> ConvertPresentationToPdf(String filePath, String outputPath, bool getMetadata) {
            initializeLicense();
            Presentation pres;
            FileInfoGroup metadata = null;
            try {
                pres = new Presentation(filePath);
                if(pres == null) {
                    return new Tuple<bool, String, FileInfoGroup>(false, strings.PresentationErrorLoad, null);
                }
            } catch(Exception e) {
                return new Tuple<bool, String, FileInfoGroup>(false, e.GetType() + (string.IsNullOrEmpty(e.Message) ? "" : ": " + e.Message), null);
            }
            try {
                pres.Save(outputPath, SaveFormat.Pdf);
                if(getMetadata) { metadata = GetMetadata(pres); }
            } catch(Exception e) {
                return new Tuple<bool, String, FileInfoGroup>(false, e.GetType() + (string.IsNullOrEmpty(e.Message) ? "" : ": " + e.Message), null);
            }
            return new Tuple<bool, String, FileInfoGroup>(true, "", metadata);
        }

        /// <summary>
        /// Slide numbers are 1-based. Any loading problem, including a presentation with no slides,
        /// reports the file-format message.
        /// </summary>
        public static Tuple<bool, String> ConvertPresentationToPdf(String filePath, String outputPath, int startPage, int endPage) {
            initializeLicense();
            Presentation pres;
            try {
                pres = new Presentation(filePath);
                if(pres == null || pres.Slides.Count == 0) {
                    return new Tuple<bool, String>(false, strings.BCPdfErrorFileFormat);
                }
            } catch(Exception) {
                return new Tuple<bool, String>(false, strings.BCPdfErrorFileFormat);
            }
            try {
                // A reversed range collapses to its end, so 5..3 becomes 3..3.
                if(startPage > endPage) {
                    startPage = endPage;
                }
                // A start past the last slide is an error, e.g. 12 in a ten-slide deck; otherwise
                // both ends are clamped to 1..Count, so 8..20 becomes 8..10 and 0..4 becomes 1..4.
                if(startPage > pres.Slides.Count) {
                    return new Tuple<bool, String>(false, strings.BCPdfStartPage + " (" + startPage + ") " + strings.BCPdfErrorStartPageSlides);
                }
                startPage = Math.Min(Math.Max(1, startPage), pres.Slides.Count);
                endPage = Math.Min(Math.Max(1, endPage), pres.Slides.Count);
                // The slide list holds consecutive 1-based numbers and never has fewer than one
                // entry; 8..10 gives {8, 9, 10}.
                int count = Math.Max(1, endPage - startPage + 1);
                int[] slides = new int[count];
                for(int i = 0; i < count; i++) {
                    slides[i] = startPage + i;
                }
                pres.Save(outputPath, slides, SaveFormat.Pdf);
            } catch(Exception e) {
                return new Tuple<bool, String>(false, strings.BCPdfErrorDuringConversion + ": " + e.Message);
            }
            return new Tuple<bool, String>(true, "");
        }

        /// <summary>
        /// An unset DateTime has year 1, as DateTime.MinValue does, and is shown as an empty string
        /// instead of a date.
        /// </summary>
        private static String GetDateString(DateTime dateTime) {
            if(dateTime.Year > 1)
                return CultureUtils.GetDateString(dateTime, "yyyy-MM-dd HH:mm tt");
            else return "";
        }

        /// <summary>
        /// Non-string properties are turned into text: the revision number by concatenation, the
        /// shared flag as 1 or 0, and total editing time as hours with two decimals, so 90 minutes
        /// becomes 1.50.
        /// </summary>
        private static FileInfoGroup GetMetadata(Presentation pres) {
            if(pres == null) return null;

            FileInfoGroup info = new FileInfoGroup(strings.PresMetadata);
            info.AddItem(strings.PresMetadataTitle, pres.DocumentProperties.Title);
            info.AddItem(strings.PresMetadataAuthor, pres.DocumentProperties.Author);
            info.AddItem(strings.PresMetadataSubject, pres.DocumentProperties.Subject);
            info.AddItem(strings.PresMetadataCompany, pres.DocumentProperties.Company);
            info.AddItem(strings.PresMetadataManager, pres.DocumentProperties.Manager);
            info.AddItem(strings.PresMetadataCategory, pres.DocumentProperties.Category);
            info.AddItem(strings.PresMetadataCreated, GetDateString(pres.DocumentProperties.CreatedTime));
            info.AddItem(strings.PresMetadataComments, pres.DocumentProperties.Comments);
            info.AddItem(strings.PresMetadataKeywords, pres.DocumentProperties.Keywords);
            info.AddItem(strings.PresMetadataFormat, pres.DocumentProperties.PresentationFormat);
            info.AddItem(strings.PresMetadataRevision, "" + pres.DocumentProperties.RevisionNumber);
            info.AddItem(strings.PresMetadataShared, pres.DocumentProperties.SharedDoc ? "1" : "0");
            info.AddItem(strings.PresMetadataLastSavedBy, pres.DocumentProperties.LastSavedBy);
            info.AddItem(strings.PresMetadataLastSaved, GetDateString(pres.DocumentProperties.LastSavedTime));
            info.AddItem(strings.PresMetadataLastPrinted, GetDateString(pres.DocumentProperties.LastPrinted));
            info.AddItem(strings.PresMetadataTotalEditTime, pres.DocumentProperties.TotalEditingTime.TotalHours.ToString("0.00"));
            return info;
        } 
    }
}
