using System;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.DataCollect;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// The manager's report lists the registry by queue: the claims of the queue, what was repaid of
/// them and the share repaid, and the total of all queues.
/// </summary>
public class ManagerReportClaimsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public ManagerReportClaimsTests(SchemaDatabase db)
    {
        _db = db;
        Guid deptor = Guid.NewGuid(), contact = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manproc), ("deptor_id", deptor), ("manager_id", Guid.NewGuid()),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("Contact", ("contact_id", contact), ("lastname", "ООО Тепло"), ("inn", "7701000001"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("root_id", registry), ("contact_id", contact), ("name", ""), ("manproc_id", _manproc),
            ("queue", (short)3), ("part", (short)0), ("creditor_no", 1), ("number_line", 1), ("date_in", new DateTime(2024, 1, 10)));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("claim_sum", 1000m),
            ("claim_date", new DateTime(2024, 2, 1)), ("date_in", new DateTime(2024, 2, 1)), ("include", true));
        _db.Insert("CreditorClaimHistory", ("hist_id", claim), ("root_id", claim), ("claim_id", claim), ("sum_paid", 250m), ("date_paid", new DateTime(2024, 3, 1)));
    }

    [Fact]
    public void The_registry_section_sums_each_queue_claims_and_repayments()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var procedure = ManagerProcedureBO.GetByManProcId(_manproc).ManagerProcedure[0];
                var claims = CreditorClaimsData.Collect(procedure, false, new DateTime(2024, 12, 31)).Список_требований_кредиторов;

                // Without the per-creditor detail of the third queue (a setting) the queue shows its totals.
                var queue = Assert.Single(claims, c => c.Наименование.StartsWith("Третья очередь"));
                Assert.False(queue.Признак_кредитора);
                Assert.Equal(string.Format("{0:#,0.00}", 1000.0), queue.Сумма);
                Assert.Equal(string.Format("{0:#,0.00}", 250.0), queue.Погашено);
                Assert.Equal(25.0.ToString("F2"), queue.Процент_погашения);
                Assert.Equal(queue.Погашено, claims.Single(c => c.Наименование == "Итого:").Погашено);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
