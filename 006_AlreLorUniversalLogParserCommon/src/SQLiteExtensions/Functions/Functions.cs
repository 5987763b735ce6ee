/*
 * Scalar SQL functions for SQLite queries: path handling, date parsing and formatting, a blank
 * check and delimiter-based token extraction. Each class's SQLiteFunction attribute gives its SQL
 * name and argument count, and Helpers binds the classes to a connection. Overloads with fewer
 * arguments are subclasses that reuse the base Invoke; a missing trailing argument reads as null
 * through Helpers.GetStringArgument's bounds check, which selects the default behavior. Most of
 * these functions catch every exception and return NULL (or false) so a bad value does not abort
 * the query.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Globalization;
using System.IO;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions
{
    /// <summary>
    /// Returns the directory without a trailing separator. "C:\logs\a.log" gives "C:\logs", and
    /// "C:\a.log", for which GetDirectoryName returns "C:\", gives "C:". Any exception ends in the
    /// catch and yields NULL.
    /// </summary>
    [SQLiteFunction(Name = "EXTRACT_PATH", Arguments = 1, FuncType = FunctionType.Scalar)]
    class EXTRACT_PATH : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                // A SQL NULL argument arrives as DBNull, which Convert.ToString turns into an
                // empty string, so the blank check below returns NULL for it.
                string inputPath = Helpers.GetStringArgument(args, 0);
                if (string.IsNullOrWhiteSpace(inputPath))
                    return null;

                string directoryName = System.IO.Path.GetDirectoryName(inputPath);
                if (directoryName.Length > 0 && directoryName[directoryName.Length - 1] == System.IO.Path.DirectorySeparatorChar)
                    return directoryName.Substring(0, directoryName.Length - 1);

                return directoryName;
            }
            catch { }

            return null;
        }
    }


    /// <summary>
    /// Returns the last path segment: "C:\logs\a.log" gives "a.log", and a path ending in a
    /// separator gives an empty string.
    /// </summary>
    [SQLiteFunction(Name = "EXTRACT_FILENAME", Arguments = 1, FuncType = FunctionType.Scalar)]
    class EXTRACT_FILENAME : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string inputPath = Helpers.GetStringArgument(args, 0);
                if (string.IsNullOrWhiteSpace(inputPath))
                    return null;

                return System.IO.Path.GetFileName(inputPath);
            }
            catch { }

            return null;
        }
    }

    /// <summary>
    /// Path.GetFullPath resolves a relative path against the process's current directory, so the
    /// same input can give different results depending on where the host runs. An invalid path
    /// throws and yields NULL.
    /// </summary>
    [SQLiteFunction(Name = "TO_ABSOULTE_PATH", Arguments = 1, FuncType = FunctionType.Scalar)]
    class TO_ABSOULTE_PATH : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string inputPath = Helpers.GetStringArgument(args, 0);
                if (string.IsNullOrWhiteSpace(inputPath))
                    return null;

                return System.IO.Path.GetFullPath(inputPath);
            }
            catch { }

            return null;
        }
    }

    [SQLiteFunction(Name = "EXTRACT_EXTENSION", Arguments = 1, FuncType = FunctionType.Scalar)]
    class EXTRACT_EXTENSION : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string inputPath = Helpers.GetStringArgument(args, 0);
                if (string.IsNullOrWhiteSpace(inputPath))
                    return null;

                string extension = System.IO.Path.GetExtension(inputPath);
                // The extension is returned without its dot: "a.tar.gz" gives "gz". A name with no
                // extension gives an empty string, not NULL.
                if (extension.Length > 0 && extension[0] == '.')
                    return extension.Substring(1);

                return extension;
            }
            catch { }

            return null;
        }
    }

    /// <summary>
    /// Both parts must be non-blank, or the result is NULL. Path.Combine returns the second part
    /// alone when it is rooted, so PATH_COMBINE('C:\logs', 'D:\x') gives 'D:\x'.
    /// </summary>
    [SQLiteFunction(Name = "PATH_COMBINE", Arguments = 2, FuncType = FunctionType.Scalar)]
    class PATH_COMBINE : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string inputPath = Helpers.GetStringArgument(args, 0);
                if (string.IsNullOrWhiteSpace(inputPath))
                    return null;

                string relativePath = Helpers.GetStringArgument(args, 1);
                if (string.IsNullOrWhiteSpace(relativePath))
                    return null;

                return System.IO.Path.Combine(inputPath, relativePath);
            }
            catch { }

            return null;
        }
    }

    /// <summary>
    /// Path.ChangeExtension adds the dot when it is missing, so 'txt' and '.txt' both turn
    /// 'a\b.log' into 'a\b.txt'. A blank new extension returns NULL and does not strip the
    /// extension.
    /// </summary>
    [SQLiteFunction(Name = "PATH_CHANGE_EXTENSION", Arguments = 2, FuncType = FunctionType.Scalar)]
    class PATH_CHANGE_EXTENSION : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string inputPath = Helpers.GetStringArgument(args, 0);
                if (string.IsNullOrWhiteSpace(inputPath))
                    return null;

                string newExtension = Helpers.GetStringArgument(args, 1);
                if (string.IsNullOrWhiteSpace(newExtension))
                    return null;

                return System.IO.Path.ChangeExtension(inputPath, newExtension);
            }
            catch { }

            return null;
        }
    }

    [SQLiteFunction(Name = "PATH_IS_ROOTED", Arguments = 1, FuncType = FunctionType.Scalar)]
    class PATH_IS_ROOTED : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string inputPath = Helpers.GetStringArgument(args, 0);
                // Blank input and errors give false rather than NULL; only a call with no
                // arguments yields NULL.
                if (string.IsNullOrWhiteSpace(inputPath))
                    return false;

                return System.IO.Path.IsPathRooted(inputPath);
            }
            catch  { }
            
            return false;
        }
    }

    /// <summary>
    /// Parses text as a date using the named culture, or the current culture when the culture
    /// argument is blank or absent. An unknown culture name throws CultureNotFoundException inside
    /// the try, so it yields NULL, as unparsable text does.
    /// </summary>
    [SQLiteFunction(Name = "Dt_Parse", Arguments = 2, FuncType = FunctionType.Scalar)]
    class Dt_Parse : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string valueString = Helpers.GetStringArgument(args, 0);
                // Null here means only a missing argument; a SQL NULL becomes "" and fails
                // TryParse instead.
                if (null == valueString)
                    return null;

                string cultureName = Helpers.GetStringArgument(args, 1);
                CultureInfo cultureInfo = CultureInfo.CurrentCulture;
                if (false == string.IsNullOrWhiteSpace(cultureName))
                    cultureInfo = CultureInfo.GetCultureInfo(cultureName);

                DateTime result;
                if (DateTime.TryParse(valueString, cultureInfo, DateTimeStyles.AllowWhiteSpaces, out result))
                    return result;
            }
            catch { }

            return null;
        }
    }

    /// <summary>
    /// With one argument, GetStringArgument(args, 1) is out of range and returns null, so the base
    /// uses the current culture.
    /// </summary>
    [SQLiteFunction(Name = "Dt_Parse", Arguments = 1, FuncType = FunctionType.Scalar)]
    class Dt_Parse2 : Dt_Parse
    {
        public override object Invoke(object[] args)
        {
            return base.Invoke(args);
        }
    }


    [SQLiteFunction(Name = "Dt_ParseExact", Arguments = 3, FuncType = FunctionType.Scalar)]
    class Dt_ParseExact : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                string valueString = Helpers.GetStringArgument(args, 0);
                if (null == valueString)
                    return null;

                string formatString = Helpers.GetStringArgument(args, 1);

                string cultureName = Helpers.GetStringArgument(args, 2);
                CultureInfo cultureInfo = CultureInfo.CurrentCulture;
                if (false == string.IsNullOrWhiteSpace(cultureName))
                    cultureInfo = CultureInfo.GetCultureInfo(cultureName);

                DateTime result;
                // A blank format falls back to free-form parsing, as in Dt_Parse.
                if (string.IsNullOrWhiteSpace(formatString))
                {
                    if (DateTime.TryParse(valueString, cultureInfo, DateTimeStyles.AllowWhiteSpaces, out result))
                        return result;
                }
                else if (DateTime.TryParseExact(valueString, formatString, cultureInfo, DateTimeStyles.AllowWhiteSpaces, out result))
                    return result;
            }
            catch { }

            return null;
        }
    }

    /// <summary>
    /// The culture argument is absent in this two-argument form, so the base uses the current
    /// culture.
    /// </summary>
    [SQLiteFunction(Name = "Dt_ParseExact", Arguments = 2, FuncType = FunctionType.Scalar)]
    class Dt_ParseExact2 : Dt_ParseExact
    {
        public override object Invoke(object[] args)
        {
            return base.Invoke(args);
        }
    }

    [SQLiteFunction(Name = "Dt_ToString", Arguments = 3, FuncType = FunctionType.Scalar)]
    class Dt_ToString : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            try
            {
                if ((args?.Length ?? 0) == 0)
                    return null;

                // Convert.ToDateTime parses text with the current culture. A value it cannot
                // convert, including a SQL NULL arriving as DBNull, throws and yields NULL.
                DateTime? dateTime = Helpers.GetDateTimeArgument(args, 0);
                if (false == dateTime.HasValue)
                    return null;

                string formatString = Helpers.GetStringArgument(args, 1);
                // With no format, either in the one-argument form or with an empty string, the
                // output comes from DateTimeToReadableString and any culture is ignored.
                if (string.IsNullOrEmpty(formatString))
                    return AlreLor.Utilities.GenericObjectSerializer.DateTimeToReadableString(dateTime.Value);

                string cultureName = Helpers.GetStringArgument(args, 2);
                CultureInfo cultureInfo = CultureInfo.CurrentCulture;
                if (false == string.IsNullOrWhiteSpace(cultureName))
                    cultureInfo = CultureInfo.GetCultureInfo(cultureName);
                return dateTime.Value.ToString(formatString, cultureInfo);
            }
            catch { }

            return null;
        }
    }

    [SQLiteFunction(Name = "Dt_ToString", Arguments = 2, FuncType = FunctionType.Scalar)]
    class Dt_ToString2 : Dt_ToString
    {
        public override object Invoke(object[] args)
        {
            return base.Invoke(args);
        }
    }

    /// <summary>
    /// The format is absent with one argument, so the base takes the readable-string path.
    /// </summary>
    [SQLiteFunction(Name = "Dt_ToString", Arguments = 1, FuncType = FunctionType.Scalar)]
    class Dt_ToString3 : Dt_ToString
    {
        public override object Invoke(object[] args)
        {
            return base.Invoke(args);
        }
    }

    /// <summary>
    /// This function has no try/catch. It returns true for no arguments, for NULL (DBNull becomes
    /// "") and for text that is only whitespace.
    /// </summary>
    [SQLiteFunction(Name = "Is_Null_Or_Whitespace", Arguments = 1, FuncType = FunctionType.Scalar)]
    public class Is_Null_Or_Whitespace : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            if ((args?.Length ?? 0) == 0)
                return true;

            string inputValue = Convert.ToString(args[0]);
            return string.IsNullOrWhiteSpace(inputValue);
        }
    }

    /// <summary>
    /// Returns the token at a zero-based index after splitting on a separator string, which
    /// defaults to ",". Negative indexes count from the end, with -1 the last token. Empty tokens,
    /// out-of-range indexes and NULL input or index give NULL.
    /// </summary>
    [SQLiteFunction(Name = "EXTRACT_TOKEN", Arguments = 3, FuncType = FunctionType.Scalar)]
    public class EXTRACT_TOKEN : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            if ((args?.Length ?? 0) == 0)
                return null;

            string inputValue = Helpers.GetStringArgument(args, 0);
            if (string.IsNullOrEmpty(inputValue))
                return null;

            if (Convert.IsDBNull(args[1]))
                return null;
            int tokenIndex = Convert.ToInt32(args[1]);
            // The two-argument overload reaches here with args.Length 2, so it uses the comma
            // default; an explicit NULL separator also means comma.
            string separator = (args.Length < 3 || Convert.IsDBNull(args[2])) ? "," : Convert.ToString(args[2]);
            if (string.IsNullOrEmpty(separator))
                return inputValue;

            var n = 0;
            var m = separator.Length;
            // tokenPositions[k] holds the start offset of token k. n counts the separators found
            // so far, which is also the index of the token being scanned.
            var tokenPositions = new List<int> { 0 };
            for (int i = 0; i < inputValue.Length; i++)
            {
                // This cheap first-character test runs before the full ordinal compare, and it
                // also skips positions where the separator would run past the end.
                if (inputValue[i] != separator[0] || m > inputValue.Length - i)
                    continue;
                if (m == 1 || string.CompareOrdinal(inputValue, i, separator, 0, m) == 0)
                {
                    // A non-negative index returns as soon as its closing separator is found. For
                    // "a,b,c" with index 1, the match at offset 3 has n == 1 and returns
                    // Substring(2, 1) = "b".
                    if (tokenIndex >= 0 && tokenIndex == n)
                    {
                        var word = inputValue.Substring(tokenPositions[n], i - tokenPositions[n]);
                        if (string.IsNullOrEmpty(word))
                            return null;
                        return word;
                    }
                    n++;
                    tokenPositions.Add(i + m);
                    // Jumping past the separator keeps overlapping matches from counting. With
                    // "::" the text "a:::b" splits into "a" and ":b".
                    i += m - 1;
                }
            }
            // With no separator found, the whole input is both token 0 and the last token (-1);
            // any other index gives NULL.
            if (n == 0)
                return (tokenIndex == 0 || tokenIndex == -1) ? inputValue : null;

            // Reached for the last token and for negative indexes. For "a,b,c" with index -1: n =
            // 2, so the actual index is 2 - 1 + 1 = 2, start = tokenPositions[2] = 4 and end = 5,
            // giving "c". Index -4 maps to -1 and returns NULL.
            var tokenIndexActual = tokenIndex < 0 ? n + tokenIndex + 1 : tokenIndex;
            if (tokenIndexActual < 0 || tokenIndexActual > n)
                return null;

            var start = tokenIndexActual > 0 ? tokenPositions[tokenIndexActual] : 0;
            // tokenPositions[k + 1] - m is where token k's closing separator begins. start == end
            // means an empty token, such as the trailing one in "a,b,", which returns NULL.
            var end = tokenIndexActual == n ? inputValue.Length : tokenPositions[tokenIndexActual + 1] - m;
            if (start == end)
                return null;
            return inputValue.Substring(start, end - start);
        }
    }

    [SQLiteFunction(Name = "EXTRACT_TOKEN", Arguments = 2, FuncType = FunctionType.Scalar)]
    public class EXTRACT_TOKEN2 : EXTRACT_TOKEN
    {
        public override object Invoke(object[] args)
        {
            return base.Invoke(args);
        }
    }
}
