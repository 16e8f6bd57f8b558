using System;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.DataCollect;
using Xunit;

/// <summary>
/// The registry section of the personal manager's report, collected from the preview's buffer.
/// </summary>
public class RegistrySectionTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public RegistrySectionTests(SchemaDatabase db) { _db = db; _db.WriteSettings(); }

    [Fact]
    public void Without_a_report_date_the_creditor_in_the_registry_is_counted()
    {
        var manproc = _db.Procedure(Guid.NewGuid(), "Иванов Иван Иванович", 10);
        _db.Execute("UPDATE ManagerProcedure SET registry_report_data = '{}' WHERE manproc_id = @p0", manproc);
        Guid creditor = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", creditor), ("lastname", "ПАО Банк"));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("root_id", registry), ("manproc_id", manproc), ("contact_id", creditor),
            ("name", "ПАО Банк"), ("queue", (short)1), ("date_in", new DateTime(2024, 3, 1)));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("manproc_id", manproc), ("contact_id", creditor),
            ("claim", "Кредитный договор № 7"), ("claim_sum", 125000m), ("claim_date", new DateTime(2024, 3, 1)), ("include", true), ("status", 1));

        Assert.Equal(1, RegistryInfoData.Collect(new ManagerReportPreviewDataBuffer(manproc)).Количество_кредиторов_включенных_в_реестр);
    }
}
