using System.Globalization;
using System.Threading;
using GARTARO.Domain;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace OBVEVO.Reports.CS.ReportLib.Tests
{
    /// <summary>
    /// The mass repayment's «Excel»: the claims as the page sends them (MassRepaymentForm2.OpenExcel) become a sheet
    /// with a row a claim and the totals, saved as the file Excel then opens.
    /// </summary>
    public class MassRepaymentExcelTests
    {
        [Fact]
        public void TheClaimsToRepayGoToTheSheetWithTheirTotals()
        {
            var culture = Thread.CurrentThread.CurrentCulture;
            // The program runs in Russian (Program.Main), whose decimal comma the export's sums are read with.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
            try
            {
                var export = new MSExcelMassRepayment(new CheckBoxStates { isInnChecked = true });
                export.SetDataInExcel("[{\"IsCurrent\":false,\"ClaimQueue\":3,\"ClaimPart\":1,\"CreditorName\":\"ООО Ромашка\",\"INN\":\"7700000001\"," +
                    "\"OGRN\":\"\",\"IsCreditorPhysical\":false,\"ClaimSum\":2000,\"ClaimRest\":1500,\"WillBeRepaid\":1500.5,\"DontTakeInMassRepayment\":false}," +
                    "{\"IsCurrent\":false,\"ClaimQueue\":3,\"ClaimPart\":1,\"CreditorName\":\"ООО Лютик\",\"ClaimSum\":100,\"ClaimRest\":100,\"WillBeRepaid\":0,\"DontTakeInMassRepayment\":true}]");
                export.Save();

                Excel.Worksheet sheet = new Excel.ApplicationClass().Workbooks.Open(export.TempFileName).ActiveSheet;
                Assert.Equal("3.1", sheet.Cells[3, 1].Value);
                Assert.StartsWith("ООО Ромашка", (string)sheet.Cells[3, 2].Value);
                Assert.Contains("ИНН 7700000001", (string)sheet.Cells[3, 2].Value);
                Assert.Equal(500.0, (double)sheet.Cells[3, 5].Value);
                Assert.Equal(1500.5, (double)sheet.Cells[3, 7].Value);
                Assert.Equal("Итого:", sheet.Cells[4, 1].Value);
                Assert.Equal("=SUM(G3:G3)", sheet.Cells[4, 7].Value);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }
    }
}
