/*
 * Converts diagram files to PDF with Aspose.Diagram and reads their document properties. Each
 * conversion first loads the file into the diagram field, picking the load format from the file
 * type. It then deletes any existing output and saves either all pages or a clamped page range.
 * Failures return false and leave a message for GetLastError. The instance GetMetadata reads
 * whatever diagram the last successful load stored.
 */
using System;
using Aspose.Diagram;
using fvp3.Data;
using fvp3.Resources;
using fvp3.Util;

namespace fvp3.Helper {
	public class VisioHelper {
		private Diagram diagram = null;
		private string lastError = null;

		public VisioHelper() {
			// Sets the license from a file name whenever an instance is constructed.
			new Aspose.Diagram.License().SetLicense("Aspose.Total.lic");
		}

		private static bool isVsdxFormat(FileType ft) {
			return ft.Equals(FileType.vsdx) || ft.Equals(FileType.vsdm) || ft.Equals(FileType.vstx) || ft.Equals(FileType.vstm);
		}

		private static bool isVsdFormat(FileType ft) {
			return ft.Equals(FileType.vsd) || ft.Equals(FileType.vst);
		}

		public bool ConvertDiagramToPdf(string inputPath, FileType inputFileType, string outputPath) {
			if (!this.loadDiagram(inputPath, inputFileType)) {
				return false;
			}
			try {
				if (FileUtils.FileExists(outputPath)) {
					FileUtils.DeleteFile(outputPath);
				}
				diagram.Save(outputPath, SaveFileFormat.PDF);
			} catch (Exception ex) {
				// The stored message is the exception type name, followed by a colon and the
				// exception text when that text is present.
				lastError = ex.GetType() + (!string.IsNullOrEmpty(ex.Message) ? ": " + ex.Message : "");
				return false;
			}
			return true;
		}

		/// <summary>
		/// Vsdx-family types and vsd/vst files get an explicit format. Any other type uses the
		/// constructor without a format, so the initial Vsdx value of lff only matters in the first
		/// branch.
		/// </summary>
		private bool loadDiagram(string inputPath, FileType inputFileType) {
			bool loadDefault = false;
			LoadFileFormat lff = LoadFileFormat.Vsdx;
			if (isVsdxFormat(inputFileType)) {
				lff = LoadFileFormat.Vsdx;
			} else if (isVsdFormat(inputFileType)) {
				lff = LoadFileFormat.Vsd;
			} else {
				loadDefault = true;
			}
			try {
				if (loadDefault) {
					diagram = new Diagram(inputPath);
				} else {
					diagram = new Diagram(inputPath, lff);
				}
				if (diagram == null) {
					lastError = strings.VisioDiagramErrorLoad;
					return false;
				}
			} catch (Exception ex) {
				lastError = ex.GetType() + (!string.IsNullOrEmpty(ex.Message) ? ": " + ex.Message : "");
				return false;
			}
			return true;
		}

		public bool ConvertDiagramToPdf(string inputPath, FileType inputFileType, string outputPath, int startPage, int endPage) {
			if (!this.loadDiagram(inputPath, inputFileType)) {
				return false;
			}
			// The range is normalized in steps. A start after the end is pulled down to the end, a
			// start beyond the page count fails, and then both ends are clamped to 1..page count.
			// With 10 pages, 3..20 saves pages 3 to 10 (PageIndex 2, PageCount 8), 5..2 saves only
			// page 2, and 12..15 fails.
			if (startPage > endPage) {
				startPage = endPage;
			}
			if (startPage > diagram.Pages.Count) {
				lastError = string.Format("{0} ({1}) {2}", strings.BCPdfStartPage, startPage, strings.BCPdfErrorStartPage);
				return false;
			}
			startPage = Math.Min(Math.Max(1, startPage), diagram.Pages.Count);
			endPage = Math.Min(Math.Max(1, endPage), diagram.Pages.Count);
			try {
				Aspose.Diagram.Saving.PdfSaveOptions pdfSaveOptions = new Aspose.Diagram.Saving.PdfSaveOptions();
				// PageIndex is zero-based, while the page numbers here start at 1.
				pdfSaveOptions.PageIndex = startPage - 1;
				pdfSaveOptions.PageCount = endPage - startPage + 1;
				if (FileUtils.FileExists(outputPath)) {
					FileUtils.DeleteFile(outputPath);
				}
				diagram.Save(outputPath, pdfSaveOptions);
			} catch (Exception ex) {
				lastError = ex.GetType() + (!string.IsNullOrEmpty(ex.Message) ? ": " + ex.Message : "");
				return false;
			}
			return true;
		}

		/// <summary>
		/// Returns the message from the most recent failure; successful calls do not reset it.
		/// </summary>
		public string GetLastError() {
			return lastError;
		}

		private static string GetDateString(DateTime dateTime) {
			// Year 1 covers DateTime.MinValue, the value of default(DateTime), and that date
			// yields an empty string.
			if (dateTime.Year > 1) {
				return CultureUtils.GetDateString(dateTime, "yyyy-MM-dd HH:mm tt");
			}
			return "";
		}

		public FileInfoGroup GetMetadata() {
			return GetMetadata(diagram);
		}

		/// <summary>
		/// Returns null for a null diagram, so the instance overload gives null until a load has
		/// succeeded.
		/// </summary>
		public static FileInfoGroup GetMetadata(Diagram diagram) {
			FileInfoGroup metadata = new FileInfoGroup(strings.VisioMetadata);
			if (diagram == null) {
				return null;
			}
			metadata.AddItem(strings.VisioMetadataTitle, diagram.DocumentProps.Title);
			metadata.AddItem(strings.VisioMetadataCreator, diagram.DocumentProps.Creator);
			metadata.AddItem(strings.VisioMetadataSubject, diagram.DocumentProps.Subject);
			metadata.AddItem(strings.VisioMetadataDescription, diagram.DocumentProps.Desc);
			metadata.AddItem(strings.VisioMetadataCompany, diagram.DocumentProps.Company);
			metadata.AddItem(strings.VisioMetadataManager, diagram.DocumentProps.Manager);
			metadata.AddItem(strings.VisioMetadataCategory, diagram.DocumentProps.Category);
			metadata.AddItem(strings.VisioMetadataTimeCreated, GetDateString(diagram.DocumentProps.TimeCreated));
			metadata.AddItem(strings.VisioMetadataTimeEdited, GetDateString(diagram.DocumentProps.TimeEdited));
			metadata.AddItem(strings.VisioMetadataKeywords, diagram.DocumentProps.Keywords);
			metadata.AddItem(strings.VisioMetadataBuildNumberCreated, diagram.DocumentProps.BuildNumberCreated);
			metadata.AddItem(strings.VisioMetadataBuildNumberEdited, diagram.DocumentProps.BuildNumberEdited);
			metadata.AddItem(strings.VisioMetadataTemplate, diagram.DocumentProps.Template);
			metadata.AddItem(strings.VisioMetadataLanguage, diagram.DocumentProps.Language);
			metadata.AddItem(strings.VisioMetadataTimeSaved, GetDateString(diagram.DocumentProps.TimeSaved));
			metadata.AddItem(strings.VisioMetadataTimePrinted, GetDateString(diagram.DocumentProps.TimePrinted));
			return metadata;
		}
	}
}
