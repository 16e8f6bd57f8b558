using System.Collections;
using System.Linq;
using Microsoft.Office.Core;
using OBVEVO.Reports.CS.ReportLib.OfficeAddin;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.Tests
{
    /// <summary>A controller as the Word add-in makes it: one button per report field; a click inserts the field.</summary>
    public class FieldsController : BaseWordController
    {
        public FieldsController(Word.Application word) : base(word)
        {
            ToolBarActions = new ArrayList { new Action("Должник", "LORDATEC.Должник.Наименование", false, false, ActionTypes.Default) };
        }

        protected override ArrayList ValidFields() => new ArrayList { "LORDATEC.ДОЛЖНИК.НАИМЕНОВАНИЕ" };

        public override void Loading()
        {
        }

        public override void DoCommand(string command) => InsertMergeField(command);
    }

    public class AddinTests
    {
        [Fact]
        public void ToolbarButtonInsertsTheFieldIntoTheDocument()
        {
            PluginConfig.TheInstance.AppPrefix = "LORDATEC";
            PluginConfig.TheInstance.AddinName = "AMAOfficeAddin";
            PluginConfig.TheInstance.AddinType = typeof(AddinTests);
            PluginConfig.TheInstance.BarKey = "AMA";
            PluginConfig.TheInstance.BarName = "Параметры документов AMA";
            var word = new Word.ApplicationClass();
            word.Documents.Add();

            var plugin = new PluginWord(word, typeof(FieldsController));
            plugin.Init();

            var bar = word.CommandBars.Cast<CommandBar>().Single(b => b.Name == "Параметры документов AMA");
            var button = (CommandBarButton)bar.Controls.Cast<CommandBarControl>().Single();
            Assert.Equal("Должник", button.Caption);
            button.Execute();
            Word.Field field = word.ActiveDocument.Fields.Item(1);
            Assert.Equal("MERGEFIELD LORDATEC.Должник.Наименование \\* MERGEFORMAT", field.Code.Text);
            Assert.Equal("«LORDATEC.Должник.Наименование»", field.Result.Text);
        }
    }
}
