using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;

/// <summary>
/// Read text lines from a file. 
/// Usage: READ_TEXT_LINES(filename, max_lines) to read up to max_lines lines from the beginning of the file,
/// READ_TEXT_LINES(filename, max_lines, skip_lines) to skip skip_lines lines before reading,
/// or READ_TEXT_LINES(filename, max_lines, skip_lines, max_chars) to also stop once max_chars characters
/// (counting skipped lines and line breaks) have been read.
/// If max_lines is null or <= 0, defaults to 10. If skip_lines is null or < 0, defaults to 0.
/// If max_chars is null or <= 0, no character limit applies.
/// </summary>
[System.Data.SQLite.SQLiteFunction(Name = "READ_TEXT_LINES", Arguments = -1, FuncType = FunctionType.Scalar)]
public class READ_TEXT_LINES : SQLiteFunction
{
    /// <summary>
    /// Any failure while reading, such as a locked path or bad encoding, is swallowed and the SQL
    /// result is NULL, so callers cannot tell an error apart from a missing file.
    /// </summary>
    public override object Invoke(object[] args)
    {
        try
        {
            if (args == null || args.Length == 0) return null;
            string filename = args[0]?.ToString();
            if (string.IsNullOrWhiteSpace(filename)) return null;

            int maxLines = 10;
            // Arguments arrive from SQLite as objects of varying types, so each is parsed from its
            // string form; unparsable or non-positive values keep the default of 10.
            if (args.Length >= 2 && args[1] != null && int.TryParse(args[1].ToString(), out int tmp) && tmp > 0) maxLines = tmp;

            int skipLines = 0;
            if (args.Length >= 3 && args[2] != null && int.TryParse(args[2].ToString(), out int tmpSkip) && tmpSkip >= 0) skipLines = tmpSkip;

            // long.MaxValue acts as "no limit", so the charCount comparisons below never stop the
            // read unless a positive max_chars was given.
            long maxChars = long.MaxValue;
            if (args.Length >= 4 && args[3] != null && long.TryParse(args[3].ToString(), out long tmpChars) && tmpChars > 0) maxChars = tmpChars;
            
            if (!System.IO.File.Exists(filename)) return null;

            // FileShare.ReadWrite lets the file be read while another process is still writing to
            // it, which is common for live log files.
            using (System.IO.FileStream fs = new System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))
            {
                using (System.IO.StreamReader sr = new System.IO.StreamReader(fs))
                {
                    List<string> lines = new List<string>();
                    long charCount = 0;

                    // Skip the requested number of lines
                    for (int i = 0; i < skipLines; i++)
                    {
                        if (sr.EndOfStream) break;
                        string skipped = sr.ReadLine();
                        // Each line is counted with Environment.NewLine's length rather than the
                        // file's real line ending, so on Windows a line of 8 characters counts as
                        // 10 whatever the file uses.
                        if (skipped != null) charCount += skipped.Length + System.Environment.NewLine.Length;
                        if (charCount >= maxChars) break;
                    }

                    for (int i = 0; i < maxLines; i++)
                    {
                        // Skipped lines use up the budget too: with max_chars 50 and 60 characters
                        // skipped, no lines are returned.
                        if (sr.EndOfStream || charCount >= maxChars) break;
                        string line = sr.ReadLine();
                        if (line == null) break;
                        charCount += line.Length + System.Environment.NewLine.Length;
                        // A line that would push the count past max_chars is dropped whole rather
                        // than cut, so the result never exceeds the limit but may hold fewer
                        // characters than it allows.
                        if (charCount > maxChars) break;
                        lines.Add(line);
                    }
                    // Returns an empty string, not NULL, when the file exists but no line fits.
                    return string.Join(System.Environment.NewLine, lines);
                }
            }
        }
        catch
        {
            return null;
        }
    }
}
