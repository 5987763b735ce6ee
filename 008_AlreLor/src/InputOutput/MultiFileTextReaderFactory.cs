/*
 * Turns a list of file names separated by semicolons or commas into paths and hands them to a
 * MultiFileTextReader. Each entry is trimmed of spaces and quotes. Non-file URIs pass through
 * unchanged, and names holding * or ? are expanded by a stack-based folder walk limited to a given
 * depth. Plain names are resolved to full paths without checking that they exist.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace AlreLor.InputOutput
{
    public static class MultiFileTextReaderFactory
    {
        /// <summary>
        /// The error flag keeps its false default here, so a bad entry throws before any reader is
        /// built.
        /// </summary>
        public static MultiFileTextReader GetMultiFileTextReader(string from, int recurse = -1, AdvancedTextReaderOptions options = null)
        {
            return new MultiFileTextReader(UnglobFilesRecurse(from, recurse).ToArray(), options);
        }

        public static Queue<string> UnglobFilesRecurse(string from, int recurse = -1, bool bIgnoreError = false)
        {
            Queue<string> q = new Queue<string>();

            // The lookahead rejects a separator lying between double quotes, so "a;b.log" stays
            // one entry; the trim below then strips the quotes.
            string[] separatedFileNames = _FilesSeparatorRegex.Split(from);

            foreach (String filename in separatedFileNames)
            {
                try
                {
                    string testfilename = filename.Trim(trimChars);

                    //Test for wildcard
                    if (testfilename.Contains("*") || testfilename.Contains("?"))
                    {
                        Uri tmpUri;
                        // An absolute URI that is not a file, such as an http address, is queued
                        // as typed with no expansion.
                        if (Uri.TryCreate(testfilename, UriKind.Absolute, out tmpUri) && !tmpUri.IsFile)
                        {
                            q.Enqueue(testfilename);
                            continue;
                        }

                        // With current directory C:\app and entry logs\*.txt, inputpath becomes
                        // C:\app\logs and the pattern becomes *.txt. A rooted entry is kept as is
                        // by Path.Combine.
                        string inputpath = Path.Combine(Directory.GetCurrentDirectory(), testfilename);
                        testfilename = Path.GetFileName(testfilename);
                        inputpath = Path.GetDirectoryName(inputpath);

                        string[] files = UnglobFoldersRecurse(inputpath, testfilename, recurse, bIgnoreError);
                        foreach (string file in files)
                            q.Enqueue(file);
                    }
                    else
                    {
                        try
                        {
                            // If the name cannot be made absolute, the trimmed name is queued
                            // unchanged.
                            testfilename = Path.GetFullPath(testfilename);
                        }
                        catch { }
                        // regular path
                        q.Enqueue(testfilename);
                    }
                }
                catch (Exception eek)
                {
                    // With bIgnoreError set, the failing entry is dropped and the remaining
                    // entries are still processed.
                    if (!bIgnoreError) throw;
                }
            }
            return q;

        }


        static string[] UnglobFoldersRecurse(string initial, string searchPattern, int recurse = -1, bool bIgnoreError = false)
        {
            List<string> files = new List<string>();
            Stack<string> stack = new Stack<string>();
            stack.Push(initial);

            while (stack.Count > 0)
            {
                string path = stack.Pop();
                try
                {
                    files.AddRange(Directory.GetFiles(path, searchPattern));
                    // Depth is the number of backslashes left after removing initial, so C:\logs
                    // gives 0 and C:\logs\a\b gives 2. Files are collected before this test.
                    // Recurse 0 therefore searches only the top folder, 1 adds one level, and -1
                    // means no limit.
                    if (recurse >= 0 && path.Replace(initial, "").Split('\\').Length - 1 >= recurse)
                    {
                        continue;
                    }

                    // Folders are popped last-pushed first, so the walk is depth-first and the
                    // resulting file order is not sorted.
                    foreach (string subDir in Directory.GetDirectories(path))
                        stack.Push(subDir);
                }
                catch (Exception eek)
                {
                    if (!bIgnoreError) throw;
                }
            }
            return files.ToArray();
        }

        static Regex _FilesSeparatorRegex = new Regex("\\s*[;,]\\s*(?!(?<=(?:^|[;,])\\s*\"(?:[^\"]|\"\"|\\\\\")*[;,]\\s*)(?:[^\"]|\"\"|\\\\\")*\"\\s*(?:[;,]|$))", RegexOptions.Compiled);
        static char[] trimChars = new char[] { ' ', '\t', '\n', '\r', '"', '\'' };
    }
}
