/*
 * Adds a stream to a structured storage writer at a backslash-separated path. Each segment before
 * the last becomes a nested storage entry under the root, and the last segment names the stream.
 */
namespace DevExpress.XtraSpreadsheet.Export {
	using System;
	using System.IO;
	using DevExpress.Utils;
	#region StructuredStorageHelper
	static class StructuredStorageHelper {
		public static void AddStreamDirectoryEntry(Utils.StructuredStorage.Writer.StructuredStorageWriter writer, string name, BinaryWriter binaryWriter) {
			string[] directories = name.Split(new char[] { '\\' }, StringSplitOptions.RemoveEmptyEntries);
			Utils.StructuredStorage.Internal.Writer.StorageDirectoryEntry current = writer.RootDirectoryEntry;
			// For "A\B\S", storages A and B are added in turn and S becomes the stream inside B.
			// Doubled or edge backslashes add no empty segments, but an empty name leaves nothing
			// to index at the last step, which throws.
			for (int i = 0; i < directories.Length - 1; i++) {
				current = current.AddStorageDirectoryEntry(directories[i]);
			}
			current.AddStreamDirectoryEntry(directories[directories.Length - 1], binaryWriter.BaseStream);
			// Flushes data still buffered in binaryWriter into the base stream that was just
			// attached to the entry.
			binaryWriter.Flush();
		}
	}
	#endregion
}
