using System;
using System.Linq;
using System.IO;

namespace AlreLor.InputOutput {
	/// <summary>
	/// Useful helper class to help in duplicating files and dealing with file paths
	/// </summary>
	public class FileAndFolderHelpers {
		/// <summary>
		/// Creates a new file name, based on the original, which does not exist yet.
		/// Useful for duplicating files with a standard names
		/// </summary>
		/// <param name="filePath">Original file path</param>
		/// <param name="destinationFolder">Destination folder. By default, same as the original file folder.</param>
		/// <param name="namePattern">Pattern of the file name. {0} corresponds to filename, {1} extension, {2} sequence number</param>
		/// <returns></returns>
		public static string GetFilePathForClone(string filePath, string destinationFolder = null, string namePattern = "{0} - Copy {2}.{1}") {
			// {0} is the name without extension and {1} the extension without its dot; for
			// "C:\logs\a.txt" the default pattern first gives "C:\logs\a - Copy 1.txt".
			string baseFolder = Path.GetDirectoryName(filePath);
			string fileName = Path.GetFileNameWithoutExtension(filePath);
			string extension = Path.GetExtension(filePath);
			if (extension != null) extension = extension.TrimStart('.');

			if (string.IsNullOrWhiteSpace(destinationFolder)) destinationFolder = baseFolder;

			int NumFile = 1;
			// Numbers count up from 1 until a name is free; a pattern without {2} never changes,
			// so the loop never ends if that file exists.
			string destinationPath = Path.Combine(destinationFolder, string.Format(namePattern, fileName, extension, NumFile));
			while (File.Exists(destinationPath)) {
				NumFile++;
				destinationPath = Path.Combine(destinationFolder, string.Format(namePattern, fileName, extension, NumFile));
			}

			return destinationPath;
		}

		/// <summary>
		/// Copies the file to a new path obtained from GetFilePathForClone
		/// </summary>
		/// <param name="filePath"></param>
		/// <param name="destinationFolder"></param>
		/// <param name="namePattern"></param>
		/// <returns></returns>
		public static string CloneFile(string filePath, string destinationFolder = null, string namePattern = "{0} - Copy {2}.{1}") {
			// Another process could create the chosen name before the copy, in which case
			// File.Copy throws rather than overwriting.
			string destinationPath = GetFilePathForClone(filePath, destinationFolder, namePattern);
			File.Copy(filePath, destinationPath);
			return destinationPath;
		}
	}
}
