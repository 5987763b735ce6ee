// Stands in for R.NET (RDotNet): how values travel between .NET and the Rscript run, as R
// literals on the way in and as a line protocol on the way out.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace RDotNet
{
    internal static class RProtocol
    {
        /// <summary>R helpers: .rv_dump writes each vector or data frame of an environment as
        /// lines "S|D", env index, name, type (or column count), length, then one value per line
        /// ("N" for NA, else "V" and the escaped text).</summary>
        public const string Header = @".rv_e <- list(globalenv())
.rv_vals <- function(v) {
  if (is.factor(v)) v <- as.character(v)
  if (inherits(v, 'POSIXt')) v <- format(v, '%Y-%m-%d %H:%M:%S')
  t <- typeof(v)
  if (!(t %in% c('character', 'double', 'integer', 'logical'))) return(NULL)
  s <- if (t == 'double') sprintf('%.17g', v) else as.character(v)
  c(t, length(v), ifelse(is.na(v), 'N', paste0('V', gsub('\n', '\\\\n', gsub('\\\\', '\\\\\\\\', s)))))
}
.rv_dump <- function(i, env, path) {
  out <- file(path, open = 'a', encoding = 'UTF-8')
  for (n in ls(env)) {
    v <- get(n, envir = env)
    if (is.data.frame(v)) {
      cols <- lapply(names(v), function(c) { x <- .rv_vals(v[[c]]); if (is.null(x)) NULL else c(c, x) })
      cols <- Filter(Negate(is.null), cols)
      writeLines(c('D', i, n, length(cols), unlist(cols)), out)
    } else if (is.atomic(v)) {
      x <- .rv_vals(v)
      if (!is.null(x)) writeLines(c('S', i, n, x), out)
    }
  }
  close(out)
}
";

        public static string Quote(string text) =>
            "'" + text.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\n", "\\n").Replace("\r", "\\r") + "'";

        public static string Literal(SymbolicExpression e)
        {
            if (e is DataFrame frame)
                return "data.frame(" + string.Join(", ", frame.Names.Select((n, i) => Quote(n) + " = " + Literal(frame.Columns[i])))
                    + (frame.Names.Count == 0 ? "" : ", ") + "stringsAsFactors = FALSE, check.names = FALSE)";
            var items = e.Values.Select(v =>
                v == null ? (e.Type == "character" ? "NA_character_" : e.Type == "double" ? "NA_real_" : e.Type == "integer" ? "NA_integer_" : "NA")
                : e.Type == "character" ? Quote(Convert.ToString(v, CultureInfo.InvariantCulture))
                : e.Type == "logical" ? ((bool)v ? "TRUE" : "FALSE")
                : e.Type == "integer" ? Convert.ToInt32(v).ToString(CultureInfo.InvariantCulture) + "L"
                : Convert.ToDouble(v).ToString("R", CultureInfo.InvariantCulture));
            var empty = e.Type == "character" ? "character(0)" : e.Type == "double" ? "numeric(0)" : e.Type + "(0)";
            return e.Values.Length == 0 ? empty : "c(" + string.Join(", ", items) + ")";
        }

        /// <summary>Replaces each environment's vectors and data frames with those R left.</summary>
        public static void Read(string[] lines, List<REnvironment> environments)
        {
            // Every vector and data frame is dropped first, so anything .rv_dump does not write is
            // gone after each Evaluate: lists, functions and attributes such as names. Factors and
            // date-times come back as character vectors. R.NET's session, by contrast, keeps each
            // object unchanged between calls.
            foreach (var env in environments)
                foreach (var name in env.Symbols.Where(s => !(s.Value is REnvironment)).Select(s => s.Key).ToList())
                    env.Symbols.Remove(name);
            int p = 0;
            SymbolicExpression ReadVector()
            {
                var type = lines[p++];
                var values = new object[int.Parse(lines[p++], CultureInfo.InvariantCulture)];
                for (int k = 0; k < values.Length; k++) values[k] = Value(type, lines[p++]);
                return new SymbolicExpression(type, values);
            }
            while (p < lines.Length)
            {
                var kind = lines[p++];
                var env = environments[int.Parse(lines[p++], CultureInfo.InvariantCulture) - 1];
                var name = lines[p++];
                if (kind == "S") { env.Symbols[name] = ReadVector(); continue; }
                var names = new List<string>();
                var columns = new List<SymbolicExpression>();
                for (int c = int.Parse(lines[p++], CultureInfo.InvariantCulture); c > 0; c--)
                {
                    names.Add(lines[p++]);
                    columns.Add(ReadVector());
                }
                env.Symbols[name] = new DataFrame(names, columns);
            }
        }

        private static object Value(string type, string line)
        {
            if (line == "N") return null;
            var text = line.Substring(1).Replace("\\\\", "\u0001").Replace("\\n", "\n").Replace("\u0001", "\\");
            switch (type)
            {
                case "double": return double.Parse(text, CultureInfo.InvariantCulture);
                case "integer": return int.Parse(text, CultureInfo.InvariantCulture);
                case "logical": return text == "TRUE";
                default: return text;
            }
        }
    }
}
