using System;
using OBVEVO.Data;
using Reporting;
using Xunit;

/// <summary>
/// The registry check (the registry list's "check the registry for errors") reads the procedure's
/// creditors, claims, repayments and pledges and then writes its report, whose texts are in the
/// hidden string table: the run gets as far as the report's first line.
/// </summary>
public class RegistryCheckTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public RegistryCheckTests(SchemaDatabase db)
    {
        _db = db;
        Guid deptor = Guid.NewGuid(), contact = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manproc), ("deptor_id", deptor), ("manager_id", Guid.NewGuid()),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("Contact", ("contact_id", contact), ("lastname", "ООО Тепло"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("root_id", registry), ("contact_id", contact), ("manproc_id", _manproc),
            ("queue", (short)3), ("part", (short)1), ("creditor_no", 1), ("number_line", 1), ("date_in", new DateTime(2024, 1, 10)));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("claim_sum", 1000m),
            ("date_in", new DateTime(2024, 1, 10)), ("include", true), ("number_line", 1));
        _db.Insert("CreditorClaimHistory", ("hist_id", claim), ("root_id", claim), ("claim_id", claim), ("sum_paid", 250m), ("date_paid", new DateTime(2024, 3, 1)));
        _db.Insert("CreditorClaimPawn", ("pawn_id", claim), ("root_id", claim), ("claim_id", claim), ("pawn_sum", 500m));
    }

    [Fact]
    public void The_check_reads_the_registry_and_stops_at_the_hidden_report_texts()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var check = new ReportBuilder2(_manproc);
                var error = Assert.Throws<NotSupportedException>(() => check.Run());
                Assert.Contains("entry azr", error.Message);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
