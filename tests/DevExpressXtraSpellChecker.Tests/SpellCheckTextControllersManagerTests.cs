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
            using (var control = (Control)Activator.CreateInstance(controlType))
            {
                var controller = SpellCheckTextControllersManager.Default.GetSpellCheckTextController(control);

                Assert.NotNull(controller);
                Assert.IsType(controllerType, controller);
            }
        }

        [Fact]
        public void Default_ControllerReadsTheTextOfItsControl()
        {
            using (var memo = new MemoEdit { Text = "teh quick fox" })
            {
                var controller = SpellCheckTextControllersManager.Default.GetSpellCheckTextController(memo);

                Assert.Equal("teh quick fox", controller.Text);
            }
        }

        [Theory]
        [InlineData(typeof(Button))]
        [InlineData(typeof(Label))]
        [InlineData(typeof(CheckEdit))]
        public void Default_GivesNoControllerForAnUnmappedControl(Type controlType)
        {
            using (var control = (Control)Activator.CreateInstance(controlType))
            {
                Assert.Null(SpellCheckTextControllersManager.Default.GetSpellCheckTextController(control));
            }
        }

        [Fact]
        public void Default_IsOneSharedInstance()
        {
            Assert.Same(SpellCheckTextControllersManager.Default, SpellCheckTextControllersManager.Default);
        }
    }
}
