/*
 * Checks that the default spell-check controller manager returns a controller of exactly the
 * mapped type for each registered control type, and null for a control type it has no mapping for.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraSpellChecker.Native;
using Xunit;

namespace DevExpressXtraSpellChecker.Tests
{
    public class SpellCheckTextControllersManagerTests
    {
        [Theory]
        [InlineData(typeof(TextBox), typeof(SimpleTextBoxTextController))]
        [InlineData(typeof(RichTextBox), typeof(RichTextBoxTextController))]
        [InlineData(typeof(TextEdit), typeof(SimpleTextEditTextController))]
        [InlineData(typeof(MemoEdit), typeof(SimpleTextEditTextController))]
        public void Default_GivesTheMappedControllerForEachRegisteredControlType(Type controlType, Type controllerType)
        {
            // Each control type is built through its parameterless constructor and disposed after
            // the check.
            using (var control = (Control)Activator.CreateInstance(controlType))
            {
                var controller = SpellCheckTextControllersManager.Default.GetSpellCheckTextController(control);

                Assert.NotNull(controller);
                // IsType requires the exact type, not a subclass.
                Assert.IsType(controllerType, controller);
            }
        }

        [Fact]
        public void Default_GivesNoControllerForAnUnmappedControl()
        {
            using (var control = new CheckEdit())
            {
                // CheckEdit has no mapping, so no controller is returned.
                Assert.Null(SpellCheckTextControllersManager.Default.GetSpellCheckTextController(control));
            }
        }
    }
}
