using System;
using System.IO;
using System.Linq;
using GARTARO.CreditorRegistry.Controllers;
using GARTARO.CreditorRegistry.Models;
using Xunit;

public class CreditorStatementTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public CreditorStatementTests(SchemaDatabase db)
    {
        _db = db;
        // The program's settings (file-store root with no stored work calendar) under a temporary profile.
        Environment.SetEnvironmentVariable("APPDATA", Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName);
    }

    [Fact]
    public void A_new_statement_gets_its_EFRSB_notice_due_five_working_days_after_receipt()
    {
        var debtor = Guid.NewGuid();
        var manproc = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("last_name", "Петров"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", debtor));
        var statement = new CreditorStatementInfo
        {
            Id = Guid.NewGuid(), ManProcId = manproc, CreditorName = "ООО Ресурс", CreditorINN = "7701000001",
            ReceiptDate = new DateTime(2024, 3, 1), ClaimSum = 25000m, ReasonDocName = "Договор поставки"
        };
        using (var conn = _db.Open())
        {
            StatementDataController.SaveStatement(statement, conn);

            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT debtor_id, date_estimated, message_type, item_type FROM EfrsbDemand WHERE item_id = @id";
                cmd.Parameters.Add(new Npgsql.NpgsqlParameter("id", statement.Id));
                using (var r = cmd.ExecuteReader())
                {
                    Assert.True(r.Read());
                    Assert.Equal(debtor, r.GetGuid(0));
                    Assert.Equal(new DateTime(2024, 3, 8), r.GetDateTime(1).Date);   // five working days after a Friday (no stored calendar: Monday-Friday)
                    Assert.Equal(25, r.GetInt16(2));
                    Assert.Equal(7, r.GetInt16(3));
                }
            }
            var listed = Assert.Single(StatementDataController.GetStatementsByManprocIdForRTK(manproc, conn));
            Assert.Equal("ООО Ресурс", listed.CreditorName);
            Assert.Equal(25000m, listed.ClaimSum);
            Assert.False(listed.IsReceiveClaimEfrsbMessagePublished);
        }
    }
}
