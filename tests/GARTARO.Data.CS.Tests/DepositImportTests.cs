using System;
using System.Collections.Generic;
using System.IO;
using App.DataExchange;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;
using Xunit;

/// <summary>
/// The deposit import of the completed-procedures analysis: an Excel sheet of court deposits is read, each row's
/// procedure (a finished citizen's procedure of the manager) is found by INN and case number, and its deposit
/// information is saved; a row that names no such procedure is reported and changes nothing.
/// </summary>
public class DepositImportTests : IClassFixture<SchemaDatabase>
{
    static readonly Guid Realization = Guid.Parse("0000000a-0000-0000-0000-000000000000");
    readonly SchemaDatabase _db;

    public DepositImportTests(SchemaDatabase db) { _db = db; }

    static string WriteSheet(params string[][] rows)
    {
        string path = Path.Combine(Path.GetTempPath(), "deposits-" + Guid.NewGuid().ToString("N") + ".xlsx");
        using (var document = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
        {
            var workbook = document.AddWorkbookPart();
            workbook.Workbook = new Workbook();
            var sheetPart = workbook.AddNewPart<WorksheetPart>();
            var data = new SheetData();
            for (int r = 0; r < rows.Length; r++)
            {
                var row = new Row { RowIndex = (uint)(r + 1) };
                for (int c = 0; c < rows[r].Length; c++)
                    row.Append(new Cell { CellReference = (char)('A' + c) + (r + 1).ToString(), DataType = CellValues.String, CellValue = new CellValue(rows[r][c]) });
                data.Append(row);
            }
            sheetPart.Worksheet = new Worksheet(data);
            workbook.Workbook.AppendChild(new Sheets()).Append(new Sheet { Id = workbook.GetIdOfPart(sheetPart), SheetId = 1, Name = "Депозиты" });
        }
        return path;
    }

    [Fact]
    public void A_rows_deposit_is_saved_to_its_finished_procedure_and_an_unknown_row_is_reported()
    {
        Guid manager = Guid.NewGuid(), debtor = Guid.NewGuid(), procedure = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"));
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Иванов Иван Иванович"), ("inn", "500100732259"));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("manager_id", manager), ("deptor_id", debtor), ("procedure_id", Realization),
            ("verdict_id", "А40-12345/2023"), ("procedure_finish", DateTime.Today.AddDays(-10)), ("is_deposit_actions_finished", false));
        string path = WriteSheet(
            new[] { "ФИО должника", "ИНН", "Номер дела", "Процедура", "Оплата в суд", "Сумма депозита" },
            new[] { "Иванов Иван Иванович", "500100732259", "А40-12345/2023", "РИ", "25000", "25 000,00" },
            new[] { "Сидоров Сидор", "7707083893", "А40-99999/2023", "РИ", "", "1000" });
        var errors = new List<string>();
        try
        {
            using (var conn = _db.Open())
            {
                var importer = new DepositImporter(path, conn, false, true, manager);
                importer.ProgressErrorMessage += errors.Add;
                importer.Start();
            }
        }
        finally { File.Delete(path); }

        using (var conn = _db.Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = "SELECT info_about_deposit FROM ManagerProcedure WHERE manproc_id = @id";
            cmd.Parameters.AddWithValue("id", procedure);
            var info = JsonConvert.DeserializeObject<InfoAboutDeposit>((string)cmd.ExecuteScalar());
            // No deposit information stored yet counts as 25 000 paid to the court in the manager's favour.
            Assert.Equal((25000d, 25000d), (info.TransferredToDeposit, info.ReceivedSum));
            Assert.True(info.IsReceived);
            Assert.True(info.TransferInFavorOfAU);
        }
        Assert.Contains(errors, e => e.StartsWith("Строка 2 из 2:") && e.Contains("не найдена"));
    }
}
