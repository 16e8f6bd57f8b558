using System;
using System.Linq;
using GARTARO.ReportPreviewPersonal.Report.DataCollect;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// With the manager's fees grouped (a setting), the personal report's current claims count the fee claims up to
/// the report date and, of their payments, those without a money operation or with a confirmed one.
/// </summary>
public class CurrentClaimsFeeTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public CurrentClaimsFeeTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void Grouped_fees_count_claims_to_the_report_date_and_confirmed_payments()
    {
        Guid contact = Guid.NewGuid(), registry = Guid.NewGuid();
        var manproc = _db.Procedure(Guid.NewGuid(), "ООО Должник", (int)DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, start: new DateTime(2024, 1, 10));
        _db.Execute("UPDATE ManagerProcedure SET assigned_manager_date = @p0 WHERE manproc_id = @p1", new DateTime(2024, 1, 10), manproc);
        _db.Insert("Contact", ("contact_id", contact), ("lastname", "Петров"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("root_id", registry), ("contact_id", contact), ("name", ""), ("manproc_id", manproc),
            ("queue", (short)11), ("part", (short)0), ("creditor_no", 1), ("number_line", 1), ("date_in", new DateTime(2024, 1, 10)));
        Guid Fee(DateTime date)
        {
            var id = Guid.NewGuid();
            _db.Insert("CreditorClaim", ("claim_id", id), ("root_id", id), ("registry_id", registry), ("claim_sum", 30000m), ("claim_date", date),
                ("date_in", date), ("include", true), ("commitment", "Вознаграждение конкурсного управляющего"), ("claim", "Определение суда"));
            return id;
        }
        var fee = Fee(new DateTime(2024, 2, 29));
        Fee(new DateTime(2024, 9, 30));
        var unconfirmed = Guid.NewGuid();
        _db.Insert("AccountTransaction", ("transaction_id", unconfirmed), ("outcome_is_confirmed", false));
        _db.Insert("CreditorClaimHistory", ("hist_id", Guid.NewGuid()), ("claim_id", fee), ("sum_paid", 10000m), ("date_paid", new DateTime(2024, 3, 5)));
        _db.Insert("CreditorClaimHistory", ("hist_id", Guid.NewGuid()), ("claim_id", fee), ("sum_paid", 5000m), ("date_paid", new DateTime(2024, 3, 6)), ("outcome_id", unconfirmed));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            OBVEVO.Common.Settings.Instance.AGroupAward = true;
            try
            {
                var procedure = ManagerProcedureBO.GetByManProcId(manproc).ManagerProcedure[0];
                var total = CurrentClaimsData.Collect(procedure, false, new DateTime(2024, 6, 30)).Текущие_требования_очереди.Single(q => q.Номер_очереди == 0);

                Assert.Equal(string.Format("{0:0.00}", 30000m), total.Сумма_требований);
                Assert.Equal(string.Format("{0:0.00}", 10000m), total.Сумма_погашений);
            }
            finally
            {
                OBVEVO.Common.Settings.Instance.AGroupAward = false;
                DB.g_Connection = null;
            }
        }
    }
}
