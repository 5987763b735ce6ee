/*
 * Keeps a most-recent-first list of opened file paths in a static list shared by the whole process
 * and persists it as JSON under the local app data folder. LoadRecentDocuments replaces the list
 * from disk, the Add and Remove methods change it only in memory, and SaveRecentDocuments writes
 * it back. ClearRecentDocuments empties it and deletes the file.
 */
using fvp3.Util;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;

namespace fvp3.Helper {
    class RecentDocumentsHelper {
        private static int MAX_RECENT = 10;
        private static List<String> recentDocuments = new List<String>();

        /// <summary>
        /// Returns the live list itself, so a caller's changes show up in later saves.
        /// </summary>
        public static List<String> GetRecentDocuments() {
            return recentDocuments;
        }

        /// <summary>
        /// A missing file, a read error or null content leaves an empty list; read errors are only
        /// logged to the console.
        /// </summary>
        public static List<String> LoadRecentDocuments() {
            String filePath = getRecentDocumentsSavePath();
            if(!FileUtils.FileExists(filePath)) {
                recentDocuments = new List<String>();
                return recentDocuments;
            } else {
                List<String> list = null;
                try {
                    using(StreamReader reader = File.OpenText(filePath)) {
                        JsonSerializer serializer = new JsonSerializer();
                        list = (List<String>)serializer.Deserialize(reader, (typeof(List<String>)));
                    }
                } catch(Exception e) {
                    Console.WriteLine("Error loading recent documents: " + e.Message);
                }
                if(list != null) {
                    recentDocuments = list;
                } else {
                    recentDocuments = new List<String>();
                }
                return recentDocuments;
            }
        }

        public static void SaveRecentDocuments() {
            String filePath = getRecentDocumentsSavePath();
            // The folder is created first because File.CreateText needs its directory to exist.
            FileUtils.CreateDirectory(getRecentDocumentsDirPath());

            try {
                using(StreamWriter writer = File.CreateText(filePath)) {
                    JsonSerializer serializer = new JsonSerializer();
                    serializer.Serialize(writer, recentDocuments);
                }
            } catch(Exception e) {
                Console.WriteLine("Error saving recent documents: " + e.Message);
            }
        }

        /// <summary>
        /// Removes any existing entry for the path so it appears once, puts it at the front, then
        /// drops entries past MAX_RECENT from the end; adding an eleventh path removes the oldest.
        /// </summary>
        public static void AddRecentDocument(String filePath) {
            RemoveRecentDocument(filePath);
            recentDocuments.Insert(0, filePath);
            while(recentDocuments.Count > MAX_RECENT) {
                recentDocuments.RemoveAt(recentDocuments.Count - 1);
            }
        }

        public static void RemoveRecentDocument(String filePath) {
            // Matching ignores case, so C:\A.txt and c:\a.txt count as the same document.
            recentDocuments.RemoveAll(delegate (String n) { return n.Equals(filePath, StringComparison.OrdinalIgnoreCase);} );
        }

        public static void ClearRecentDocuments() {
            recentDocuments = new List<string>();
            FileUtils.DeleteFile(getRecentDocumentsSavePath());
        }

        private static String getRecentDocumentsSavePath() {
            return getRecentDocumentsDirPath() + "\\recent.dat";
        }

        private static String getRecentDocumentsDirPath() {
            return FileUtils.GetLocalAppDataFolder() + "\\File Viewer Plus 3";
        }
    }
}
