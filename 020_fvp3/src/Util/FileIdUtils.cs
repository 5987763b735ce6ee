using System.IO;
using fvp3.Data;
using TrIDEngine.TrIDEngine;
using System.Collections.Generic;

namespace fvp3.Util
{
    public class FileIdUtils
    {
        private static PatternEngine PE;

        /// <summary>
        /// extOverrides is overrides for incorrectly identified microsoft 
        /// file types such as docx with odt because file has the same identification
        /// NOTE:  If it turns out the another extension of the same type needs to be overridden
        /// and we are uncomfortable overriding the first extension with both it is possible
        /// to do so.  In this case PPT had PPS and POT needing an override, however overriding
        /// PPT with both of those overrides mpp => ppt when it should have been mpp so we moved
        /// it to the next extension of the host type in the "doc" list.
        /// To do this we would setup an override list of it's own appropriately
        /// if needed in the future.
        /// </summary>
        private static Dictionary<FileType, List<FileType>> extOverrides = new Dictionary<FileType, List<FileType>>{
            { FileType.doc, new List<FileType>{ FileType.dot, FileType.xls, FileType.vss, FileType.vsd, FileType.vst, FileType.vdw,
                                                FileType.ppt, FileType.pot, FileType.pps, FileType.mpp, FileType.mpt } },
            { FileType.docx, new List<FileType>{ FileType.docm, FileType.dotx, FileType.dotm } },
            { FileType.xls, new List<FileType>{ FileType.doc, FileType.dot, FileType.xlt, FileType.vss, FileType.vsd, FileType.vst, FileType.vdw,
                                                FileType.ppt, FileType.pot, FileType.pps, FileType.mpp, FileType.mpt } },
            { FileType.xlsx, new List<FileType>{ FileType.xlsm, FileType.xltx, FileType.xltm } }
        };

        public static FileType IdentifyFileType (string filePath)
        {
            FileType fileType = null;
            string userInput = FileUtils.GetFileExtensionWithoutDot(filePath);

            // Engine and definitions are created once and shared by later calls; this lazy check
            // has no locking.
            if (PE == null)
            {
                PE = new PatternEngine();
                loadDefs();
            }

            try
            {
                PE.SubmitFile(filePath); //Analysis engine will analyze the submitted file. The engine doesn't load the file in memory so file size is not important.
                PE.IsBinary();           //If not called Analyze() will fail if file contains special char (because of regular expression matching).
                PE.Analyze();

                // Takes the top result's tag; if the engine returns no results, indexing [0]
                // throws and the catch below turns it into a generic open failure.
                fileType = FileType.GetFileType(PE.GetResultsData(1)[0].ExtraInfo.Tag);

                if (fileType.Equals(FileType.unknown))
                {
                    // An unknown content match defers entirely to the extension, whatever it is.
                    fileType = FileType.GetFileType(userInput); //if it doesn't know what kind of file it is try to use the user input
                }
                else if (extOverrides.ContainsKey(fileType))
                {
                    
                    // Only applies when the content match is one of the listed host types; the
                    // first override whose extension equals the file's extension wins, otherwise
                    // the content match stands.
                    foreach (FileType f in extOverrides[fileType])
                    {
                        // Comparison is exact and case-sensitive, so an extension in different
                        // case keeps the content match.
                        if (f.Extension.Equals(userInput))
                        {
                            fileType = f;
                            break;
                        }
                    }
                }
            }
            catch (System.Exception e)
            {
                // Any failure, including one from analysis rather than opening, is rethrown with
                // only the message kept.
                throw new System.Exception("Could not open file for analysis: " + e.Message);
            }
            
            return fileType;
        }

        private static void loadDefs ()
        {
            // Every file in lib\defs beside the executable is loaded as a definition, so stray
            // files there are loaded too.
            string path = FileUtils.GetCurrentProcessDirectoryWithTrailingBackslash() + @"lib\defs";

            foreach (string s in Directory.GetFiles(path))
            {
                PE.LoadDefinition(s);
            }
        }
    }


}
