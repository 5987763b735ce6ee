/*
 * Runs the embedded-Python agents on this machine's Python through pythonnet, both as jobs and
 * through the agent's template and validation methods. EmbeddedPython sets the library and home
 * paths in both the .NET and the native environment, and each test class calls it from its
 * constructor. The script tests feed values through InputsGrid, and GlobalsGrid keeps named
 * variables from one event or poll to the next. Results are read back through OutputsGrid.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    /// <summary>Points pythonnet at the machine's libpython unless PYTHONNET_PYDLL/PYTHONHOME say otherwise.</summary>
    internal static class EmbeddedPython
    {
        /// <summary>
        /// setenv from the C library, called with overwrite 1 so that an existing native value is
        /// replaced.
        /// </summary>
        [DllImport("libc")]
        private static extern int setenv(string name, string value, int overwrite);

        public static void Use()
        {
            Set("PYTHONNET_PYDLL", () => Directory.GetDirectories("/usr/lib", "*-linux-gnu*").SelectMany(d => Directory.GetFiles(d, "libpython3*.so.1.0")).First());
            Set("PYTHONHOME", () => "/usr");
        }

        // Python reads the process environment itself, so the variable goes to libc as well.
        private static void Set(string name, Func<string> value)
        {
            // The default is computed only when the variable is unset, so a preset PYTHONNET_PYDLL
            // skips the directory search.
            var current = Environment.GetEnvironmentVariable(name) ?? value();
            Environment.SetEnvironmentVariable(name, current);
            setenv(name, current, 1);
        }
    }

    /// <summary>
    /// Places the class in the Embedded Python collection and tags it with Category EmbeddedPython
    /// so test runs can filter on it.
    /// </summary>
    [Collection("Embedded Python"), Trait("Category", "EmbeddedPython")]
    public class PythonTests
    {
        public PythonTests() { EmbeddedPython.Use(); }

        /// <summary>
        /// count is listed in GlobalsGrid, so (count or 0) + 1 counts the events across calls.
        /// </summary>
        private const string Script = "# speed doubled, and a running count kept in a global\nspeed = input('speed')\ncount = (count or 0) + 1\ndoubled = float(speed) * 2\n";

        [Fact]
        public void Action_agent_runs_the_script_per_event_and_keeps_its_globals()
        {
            // The job's UniqueId is 7, and deleting data_7.json first lets count start at 1 as
            // asserted.
            File.Delete("data_7.json");
            var run = Run(Job("RalvaVik.Python.ActionAgent, RalvaVikPython", new JArray(
                    Setting("CheckBox", "UseEnvironmentVariables", true), Upload("File", "double.py", Script),
                    Setting("Grid", "InputsGrid", "[{'Name': 'speed', 'Mapping': 'Speed'}]"),
                    Setting("Grid", "GlobalsGrid", "[{'Name': 'count'}]"),
                    Setting("Grid", "OutputsGrid", "[{'Name': 'doubled', 'Type': 'Double'}, {'Name': 'count', 'Type': 'Int'}, {'Name': 'Speed', 'Type': 'Double'}]"),
                    Setting("DropDown", "PayloadChange", "AppendToExisting")),
                "Speed:Double", new[] { new[] { new { Speed = 60.0 }, new { Speed = 1.5 } } }));

            Assert.Empty(run.Errors);
            // AppendToExisting keeps the event's Speed ahead of the results. 60.0 doubles to 120.0
            // with count 1, then 1.5 doubles to 3.0 with count 2.
            Assert.Equal("[{\"Speed\":60.0,\"doubled\":120.0,\"count\":1},{\"Speed\":1.5,\"doubled\":3.0,\"count\":2}]", run.Output().ToString(Newtonsoft.Json.Formatting.None));
        }

        [Fact]
        public void An_input_inside_a_conversion_call_gets_its_template_row_and_event_value()
        {
            const string script = "speed = float(input('speed'))\nlabel = input('label')\ndoubled = speed * 2\n";
            var agent = new RalvaVik.Python.ActionAgent();
            agent.OnRequestParentOutputAttributes += (s, e) => e.ParentOutputs = new System.Collections.Generic.List<XMIoT.Framework.Attribute>();
            // The parent output list is empty, and the uploaded script is passed as the File value
            // used to fill the template.
            var filled = XMIoT.Framework.Settings.Settings.Parse(agent.GetConfigurationTemplate(Component("RalvaVik.Python.ActionAgent"),
                new System.Collections.Generic.Dictionary<string, string> { ["File"] = Upload("File", "conv.py", script)["Value"].ToString() }));
            var rows = ((XMIoT.Framework.Settings.Grid)filled.Find("InputsGrid")).Rows.ToList();
            // Both input() calls become rows in script order, including the one wrapped in
            // float().
            Assert.Equal(new[] { "speed", "label" }, rows.Select(r => r["Name"].ToString()));

            var run = Run(Job("RalvaVik.Python.ActionAgent, RalvaVikPython", new JArray(
                    Setting("CheckBox", "UseEnvironmentVariables", true), Upload("File", "conv.py", script),
                    Setting("Grid", "InputsGrid", new JArray(rows.Select(r => new JObject { ["Name"] = r["Name"].ToString(), ["Mapping"] = r["Name"].ToString() })).ToString()),
                    Setting("Grid", "OutputsGrid", "[{'Name': 'doubled', 'Type': 'Double'}]")),
                "speed:Double,label:String", new[] { new[] { new { speed = 60.0, label = "a" } } }));

            Assert.Empty(run.Errors);
            // float(input('speed')) reads 60.0, so doubled is 120.0.
            Assert.Equal(120.0, (double)run.Output().Single()["doubled"]);
        }

        [Fact]
        public void Listener_runs_the_script_on_each_poll_and_keeps_its_globals()
        {
            File.Delete("data_8.json");
            var job = Job("RalvaVik.Python.Listener, RalvaVikPython", new JArray(
                Upload("File", "tick.py", "ticks = (ticks or 0) + 1\n"),
                Setting("Grid", "GlobalsGrid", "[{'Name': 'ticks'}]"),
                Setting("Grid", "OutputsGrid", "[{'Name': 'ticks', 'Type': 'Long'}]")));
            // Id 8 pairs with the data_8.json deleted above, and Polls 3 runs the script three
            // times with no events.
            job["UniqueId"] = 8;
            job["Polls"] = 3;

            var run = Run(job);

            // ticks persists through GlobalsGrid, so the three polls publish 1, 2 and 3.
            Assert.Equal(new long[] { 1, 2, 3 }, run.Output().Select(o => (long)o["ticks"]));
        }

        [Fact]
        public void A_failing_script_reports_the_event_as_an_error()
        {
            // The batch has three events. Speed 0 divides by zero, the second event has no Speed
            // so int() fails on its input, and Speed 4 gives 0.25.
            var run = Run(Job("RalvaVik.Python.ActionAgent, RalvaVikPython", new JArray(
                    Setting("CheckBox", "UseEnvironmentVariables", true), Upload("File", "fail.py", "speed = input('speed')\nresult = 1 / int(speed)\n"),
                    Setting("Grid", "InputsGrid", "[{'Name': 'speed', 'Mapping': 'Speed'}]"),
                    Setting("Grid", "OutputsGrid", "[{'Name': 'result', 'Type': 'Double'}]")),
                "Speed:Int", new[] { new object[] { new { Speed = 0 }, new { Other = 1 }, new { Speed = 4 } } }));

            Assert.Contains("division by zero", run.Errors[0].Message);
            Assert.Contains("invalid literal for int() with base 10: ''", run.Errors[1].Message);
            // A failing event is reported as an error and the run moves on to the next event. The
            // errors keep event order.
            Assert.Equal(2, run.Errors.Count);
            Assert.Equal(0.25, (double)run.Output().Single()["result"]);
        }

        [Fact]
        public void Server_variables_stand_in_for_the_path_fields()
        {
            // With UseServerVariables true and all three variable names given, Validate accepts
            // the settings even though the path fields themselves are absent.
            var errors = new RalvaVik.Python.ActionAgent().Validate(new System.Collections.Generic.Dictionary<string, string> { ["UseServerVariables"] = "true",
                ["PythonHomeVariable"] = "PyHome", ["PythonPathVariable"] = "PyPath", ["PythonDLLVariable"] = "PyDll", ["File"] = "f" });

            Assert.Empty(errors);
        }
    }
}
