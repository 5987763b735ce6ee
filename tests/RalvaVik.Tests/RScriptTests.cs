/*
 * Runs the R script agent over one batch of two events. It runs either once per event with the
 * fields as R variables, or once over the whole batch as a data frame named Input. PayloadChange
 * New makes the output hold only Total and Label from the Outputs grid.
 */
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class RScriptTests
    {
        /// <summary>
        /// This helper shadows Jobs.Job, so the shared helper is called by its full name.
        /// </summary>
        private static JObject Job(bool bulk, string script) => Jobs.Job("RalvaVik.RScriptAgent.ActionAgent, RalvaVikRScriptAgent", new JArray(
                Setting("CheckBox", "BulkScript", bulk), Setting("ScriptBox", "Script", script), Setting("DropDown", "PayloadChange", "New"),
                Setting("Grid", "Outputs", "[{'Name': 'Total', 'Type': 'Double'}, {'Name': 'Label', 'Type': 'String'}]")),
            "Qty:Int,Price:Double,Name:String", new[] { new object[] { new { Qty = 2, Price = 1.5, Name = "bolt" }, new { Qty = 3, Price = 0.5, Name = "nut" } } });

        [Fact]
        public void Runs_the_script_once_per_event()
        {
            var run = Run(Job(false, "Total <- Qty * Price\nLabel <- toupper(Name)"));

            // 2 * 1.5 = 3.0 and 3 * 0.5 = 1.5, and toupper runs on each event's Name.
            Assert.Equal("[{\"Total\":3.0,\"Label\":\"BOLT\"},{\"Total\":1.5,\"Label\":\"NUT\"}]", run.Output().ToString(Newtonsoft.Json.Formatting.None));
        }

        [Fact]
        public void Runs_the_script_once_over_the_batch_as_a_data_frame()
        {
            var run = Run(Job(true, "Input$Total <- Input$Qty * Input$Price\nInput$Label <- paste0(Input$Name, '-', nrow(Input))"));

            // nrow(Input) is 2 for the whole batch, so each label ends in -2.
            Assert.Equal("[{\"Total\":3.0,\"Label\":\"bolt-2\"},{\"Total\":1.5,\"Label\":\"nut-2\"}]", run.Output().ToString(Newtonsoft.Json.Formatting.None));
        }
    }
}
