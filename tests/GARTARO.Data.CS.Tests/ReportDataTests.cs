using System;
using GARTARO.Data.CS.EFRSB;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The EFRSB final report's secured claim: a repayment edited once leaves its old version in the
/// history with a successor id, and only the newest version counts.
/// </summary>
public class ReportDataTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public ReportDataTests(SchemaDatabase db)
    {
        _db = db;
        Guid deptor = Guid.NewGuid(), manager = Guid.NewGuid(), court = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid(), newer = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"), ("inn", "7700000000"),
            ("post_index", "101000"), ("region1", "г. Москва"), ("city", ""), ("a_address", "ул. Мира, 1"),
            ("post_index2", ""), ("region2", ""), ("city2", ""), ("a_address2", ""));
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Иван"), ("middlename", "Иванович"),
            ("a_index", "101000"), ("a_region", "г. Москва"), ("a_city", ""), ("a_address", "ул. Мира, 2"), ("corresp_address_json", "{}"));
        _db.Insert("Contact", ("contact_id", court), ("lastname", "Арбитражный суд г. Москвы"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manproc), ("deptor_id", deptor), ("manager_id", manager),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)), ("contact_id", court),
            ("verdict_def_id", "А40-1/2024"), ("procedure_start", new DateTime(2024, 1, 10)),
            ("assigned_manager_date", new DateTime(2024, 1, 10)), ("procedure_finish", new DateTime(2024, 7, 10)));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("root_id", registry), ("name", "Банк"), ("manproc_id", _manproc),
            ("queue", (short)3), ("part", (short)0), ("creditor_no", 1), ("number_line", 1), ("date_in", new DateTime(2024, 2, 1)));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("status", 1),
            ("claim_sum", 5000m), ("date_in", new DateTime(2024, 2, 1)), ("include", true));
        _db.Insert("CreditorClaimHistory", ("hist_id", Guid.NewGuid()), ("claim_id", claim), ("sum_paid", 300m),
            ("next_id", newer), ("date_in", new DateTime(2024, 3, 1)));
        _db.Insert("CreditorClaimHistory", ("hist_id", newer), ("claim_id", claim), ("sum_paid", 400m),
            ("date_in", new DateTime(2024, 3, 2)));
        _db.WriteSettings();
    }

    [Fact]
    public void A_secured_claim_counts_only_the_newest_version_of_an_edited_repayment()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var claim = Assert.Single(ReportData.GetReportData(_manproc).CreditorClaims);
                Assert.Equal(400m, claim.PaidSum);
                Assert.Equal(400m, claim.ClaimSum);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
