// Stands in for R.NET (RDotNet): the engine, environments, vectors and data frames the agents use.
// Values live on the .NET side; each Evaluate writes them into an R program, runs the script with
// the machine's Rscript and reads every variable back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace RDotNet
{
    public class EvaluationException : Exception
    {
        public EvaluationException(string message) : base(message) { }
    }

    public class REngine
    {
        private static REngine instance;
        private static string rHome;
        private readonly List<REnvironment> environments = new List<REnvironment>();

        private REngine() { GlobalEnvironment = new REnvironment(this, null); environments.Add(GlobalEnvironment); }

        /// <summary>Finds R: the given home, else R_HOME, else Rscript on the PATH.</summary>
        public static void SetEnvironmentVariables(string rPath = null, string rHome = null)
        {
            // rPath is ignored here; in R.NET it names the folder of R's native library, which is
            // then put on the PATH.
            REngine.rHome = rHome ?? Environment.GetEnvironmentVariable("R_HOME");
        }

        /// <summary>
        /// dll is ignored here, since no R library is loaded into the process.
        /// </summary>
        public static REngine GetInstance(string dll = null) => instance ?? (instance = new REngine());

        /// <summary>
        /// Has no effect here; in R.NET it makes Evaluate print visible results as the R console
        /// would.
        /// </summary>
        public bool AutoPrint { get; set; } = true;
        public REnvironment GlobalEnvironment { get; }

        public REnvironment CreateEnvironment(REnvironment parent)
        {
            var env = new REnvironment(this, parent);
            environments.Add(env);
            return env;
        }

        internal void Remove(REnvironment env) => environments.Remove(env);

        public void SetSymbol(string name, SymbolicExpression expression) => GlobalEnvironment.SetSymbol(name, expression);

        public SymbolicExpression CreateCharacter(string value) => new SymbolicExpression("character", new object[] { value });
        public SymbolicExpression CreateNumeric(double value) => new SymbolicExpression("double", new object[] { value });
        public SymbolicExpression CreateLogical(bool value) => new SymbolicExpression("logical", new object[] { value });
        public SymbolicExpression CreateInteger(int value) => new SymbolicExpression("integer", new object[] { value });

        public DataFrame CreateDataFrame(IEnumerable[] columns, string[] columnNames)
        {
            var vectors = columns.Select(c =>
            {
                var element = c?.GetType().GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>))?.GetGenericArguments()[0];
                var type = element == typeof(double) ? "double" : element == typeof(int) ? "integer" : element == typeof(bool) ? "logical" : "character";
                return new SymbolicExpression(type, c?.Cast<object>().ToArray() ?? new object[0]);
            }).ToList();
            var rows = vectors.Select(v => v.Values.Length).DefaultIfEmpty(0).Max();
            foreach (var v in vectors.Where(v => v.Values.Length < rows)) v.Values = new object[rows];
            return new DataFrame(columnNames.ToList(), vectors);
        }

        /// <summary>Runs the code with Rscript over the current variables and takes back the results.</summary>
        public SymbolicExpression Evaluate(string statement)
        {
            // R.NET keeps every object in one embedded R session, but here each call starts a
            // fresh Rscript process, so only the variables that RProtocol reads back survive
            // between calls. The result is always null rather than the value of the last
            // expression.
            var program = new StringBuilder(RProtocol.Header);
            for (int i = 1; i < environments.Count; i++)
                program.AppendLine($".rv_e[[{i + 1}]] <- new.env(parent = .rv_e[[{environments.IndexOf(environments[i].Parent ?? GlobalEnvironment) + 1}]])");
            for (int i = 0; i < environments.Count; i++)
                foreach (var symbol in environments[i].Symbols)
                    program.AppendLine($"assign({RProtocol.Quote(symbol.Key)}, {(symbol.Value is REnvironment e ? $".rv_e[[{environments.IndexOf(e) + 1}]]" : RProtocol.Literal(symbol.Value))}, envir = .rv_e[[{i + 1}]])");
            program.AppendLine(statement);
            var output = Path.GetTempFileName();
            program.AppendLine($"for (.rv_i in seq_along(.rv_e)) .rv_dump(.rv_i, .rv_e[[.rv_i]], {RProtocol.Quote(output)})");
            var script = Path.GetTempFileName() + ".R";
            File.WriteAllText(script, program.ToString(), new UTF8Encoding(false));
            try
            {
                var rscript = rHome != null && File.Exists(Path.Combine(rHome, "bin", "Rscript")) ? Path.Combine(rHome, "bin", "Rscript") : "Rscript";
                var start = new ProcessStartInfo(rscript, "--vanilla \"" + script + "\"") { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true };
                using (var process = Process.Start(start))
                {
                    var stdout = process.StandardOutput.ReadToEndAsync();
                    var errors = process.StandardError.ReadToEnd();
                    process.WaitForExit();
                    if (process.ExitCode != 0) throw new EvaluationException(errors.Trim());
                }
                RProtocol.Read(File.ReadAllLines(output, Encoding.UTF8), environments);
                return null;
            }
            finally
            {
                File.Delete(script);
                File.Delete(output);
            }
        }
    }

    public class SymbolicExpression : IDisposable
    {
        internal SymbolicExpression(string type, object[] values) { Type = type; Values = values; }
        internal string Type { get; }
        internal object[] Values { get; set; }
        /// <summary>
        /// Does nothing here, whereas R.NET disposing releases the underlying R object handle.
        /// </summary>
        public void Dispose() { }
    }

    public class REnvironment : SymbolicExpression
    {
        internal REnvironment(REngine engine, REnvironment parent) : base("environment", new object[0]) { Engine = engine; Parent = parent; }
        public REngine Engine { get; }
        internal REnvironment Parent { get; }
        internal Dictionary<string, SymbolicExpression> Symbols { get; } = new Dictionary<string, SymbolicExpression>();

        public void SetSymbol(string name, SymbolicExpression expression) => Symbols[name] = expression;

        public SymbolicExpression GetSymbol(string name)
        {
            for (var env = this; env != null; env = env.Parent ?? (env == Engine.GlobalEnvironment ? null : Engine.GlobalEnvironment))
                if (env.Symbols.TryGetValue(name, out var value)) return value;
            throw new EvaluationException("object '" + name + "' not found");
        }

        public void Close() => Engine.Remove(this);
    }

    public class DataFrame : SymbolicExpression
    {
        internal DataFrame(List<string> names, List<SymbolicExpression> columns) : base("data.frame", new object[0]) { Names = names; Columns = columns; }
        internal List<string> Names { get; }
        internal List<SymbolicExpression> Columns { get; }
        public int RowCount => Columns.Count == 0 ? 0 : Columns[0].Values.Length;
        public DataFrameRow GetRow(int index) => new DataFrameRow(this, index);
    }

    public class DataFrameRow
    {
        private readonly DataFrame frame;
        private readonly int index;
        internal DataFrameRow(DataFrame frame, int index) { this.frame = frame; this.index = index; }
        public object this[string name] => frame.Columns[frame.Names.IndexOf(name)].Values[index];
    }

    public static class SymbolicExpressionExtension
    {
        public static string[] AsCharacter(this SymbolicExpression e) => e.Values.Select(v => v == null ? null : v is bool b ? (b ? "TRUE" : "FALSE") : Convert.ToString(v, CultureInfo.InvariantCulture)).ToArray();
        public static double[] AsNumeric(this SymbolicExpression e) => e.Values.Select(v => v == null ? double.NaN : Convert.ToDouble(v, CultureInfo.InvariantCulture)).ToArray();
        public static int[] AsInteger(this SymbolicExpression e) => e.Values.Select(v => v == null ? int.MinValue : Convert.ToInt32(v is double d ? Math.Truncate(d) : v, CultureInfo.InvariantCulture)).ToArray();
        public static bool[] AsLogical(this SymbolicExpression e) => e.Values.Select(v => v is string s ? s == "TRUE" || s == "true" || s == "T" : Convert.ToBoolean(v ?? false, CultureInfo.InvariantCulture)).ToArray();
        public static DataFrame AsDataFrame(this SymbolicExpression e) => e as DataFrame ?? throw new InvalidCastException("The value is not a data frame.");
    }
}
