using System;
using System.Data;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using OBVEVO.Common.CS.Reports;
using OBVEVO.Common.CS.UI.Helpers;
using OBVEVO.Common.CS.USettings;
using OBVEVO.Reports.CS.ReportLib;
using Xceed.Grid;
using Xunit;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace OBVEVO.Common.CS.Tests
{
    public class GridTests
    {
        private static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "commoncs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        private static System.Data.DataTable Debtors()
        {
            var table = new System.Data.DataTable("Debtors");
            table.Columns.Add("name", typeof(string));
            table.Columns.Add("debt", typeof(decimal));
            table.Rows.Add("ООО «Ромашка»", 1500.5m);
            table.Rows.Add("ИП Иванов", 20m);
            return table;
        }

        [Fact]
        public void GridLayoutSavedToSettingsFileIsLoadedBackIntoTheGrid()
        {
            UserSettings.DefPath = NewFolder();
            var settings = new UserSettings();
            GridSettings layout = settings.NewGridSettings("Debtors", "admin", "Мой вид", false);
            GridHelper.MakeColumn(layout, "name", "Должник", 250, true);
            GridHelper.MakeMoneyColumn(layout, "debt", "Долг", 90, true);
            GridHelper.MakeColumn(layout, "inn", "ИНН", 80, true, false);
            settings.Save();

            GridSettings loaded = new UserSettings().GetGridSettings("Debtors", "admin", "Мой вид");
            var grid = new GridControl();
            GridHelper.SetUpGrid(grid, loaded, Debtors());

            Assert.Equal(new[] { "name", "debt", "inn" }, loaded.Columns.Cast<ColumnSettings>().Select(c => c.Name));
            Assert.Equal("Должник", grid.Columns["name"].Title);
            Assert.Equal(90, grid.Columns["debt"].Width);
            Assert.Equal("#,##0.00", grid.Columns["debt"].FormatSpecifier);
            Assert.False(grid.Columns["inn"].Visible);
        }

        [Fact]
        public void GridReportInWordComesFromTheTemplateFolder()
        {
            string dir = NewFolder();
            Config.TheInstance.TplDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "templates");
            Config.TheInstance.TmpDir = dir;
            Config.TheInstance.SilenceMode = false;
            ElementFactory.TheInstance.Register("grid", typeof(EGrid));
            DocumentFactory.TheInstance.Reset();
            DocumentFactory.TheInstance.LoadDocumentMetainfo();
            var grid = new GridControl();
            var layout = new GridSettings("Debtors", "admin", "", true);
            GridHelper.MakeColumn(layout, "name", "Должник", 250, true);
            GridHelper.MakeMoneyColumn(layout, "debt", "Долг", 90, true);
            GridHelper.SetUpGrid(grid, layout, Debtors());

            IDocument doc = DocumentFactory.TheInstance.Produce("common::grid_report_word", new CGridContext(grid, true));
            string result = Path.Combine(dir, "Отчёт.doc");
            new GenerationController(doc, false, result, false).Generate();

            using (var package = WordprocessingDocument.Open(result, false))
            {
                var rows = package.MainDocumentPart.Document.Body.Descendants<W.TableRow>()
                    .Select(r => r.Elements<W.TableCell>().Select(c => c.InnerText).ToArray()).ToList();
                Assert.Equal(new[] { "Должник", "Долг" }, rows[0]);
                Assert.Equal("ООО «Ромашка»", rows[1][0]);
                Assert.Equal(3, rows.Count);
            }
        }
    }
}
