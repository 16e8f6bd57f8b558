using System;
using System.Web.Script.Serialization;
using DebtorAccountsData;
using GARTARO.Domain.DebtorDebt;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// The manager's report lists the receivables marked for it, also one whose sum is not entered yet
/// and whose claim is marked sent without a date.
/// </summary>
public class ManagerReportReceivablesTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public ManagerReportReceivablesTests(SchemaDatabase db)
    {
        _db = db;
        Guid deptor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manproc), ("deptor_id", deptor), ("manager_id", Guid.NewGuid()),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("DeptorsDebt", ("ID", Guid.NewGuid()), ("manproc_id", _manproc), ("DebitorName", "ООО Дебитор"), ("in_report", true),
            ("debt_pretenzion", new JavaScriptSerializer().Serialize(new DebtPretenzionInfoData { IsSend = true })));
    }

    [Fact]
    public void A_receivable_without_sum_and_claim_date_is_in_the_report()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var procedure = ManagerProcedureBO.GetByManProcId(_manproc).ManagerProcedure[0];
                var debt = Assert.Single(DebtReportBuilder.BuildDebtorReport(procedure).Дебиторка);

                Assert.Equal("ООО Дебитор", debt.Дебитор);
                Assert.Equal(string.Format("{0:#,0.00}", 0.0), debt.Сумма);
                Assert.StartsWith("Направлена претензия.", debt.Примечание);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
    [Fact]
    public void The_unpaid_debt_after_completed_enforcement_is_less_the_repaid_and_exacted_sums()
    {
        Guid deptor = Guid.NewGuid(), manproc = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", deptor), ("manager_id", Guid.NewGuid()),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("DeptorsDebt", ("ID", Guid.NewGuid()), ("manproc_id", manproc), ("DebitorName", "ООО Дебитор"), ("in_report", true),
            ("Summ", 1000.0), ("sum_repaid_debtor", 200.0), ("ExactSumm", 300m),
            ("debt_executive_documents", "{\"IsEnforcementProceedingsCompleted\":true,\"EndReason\":\"п. 1\"}"));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var procedure = ManagerProcedureBO.GetByManProcId(manproc).ManagerProcedure[0];
                var debt = Assert.Single(DebtReportBuilder.BuildDebtorReport(procedure).Дебиторка);

                Assert.Contains("непогашенной задолженности 500 ", debt.Примечание.Replace("<br/>", " "));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
