using System;
using GARTARO.ReportPreviewPersonal.Controllers;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.DataCollect;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// The debtor's, the team's and the receivables sections of the personal manager's report for rows
/// the cards leave partly empty.
/// </summary>
public class DebtorAndTeamSectionsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public DebtorAndTeamSectionsTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_former_name_list_stored_as_json_null_gives_no_former_names()
    {
        var manproc = _db.Procedure(Guid.NewGuid(), "Иванов Иван Иванович", 10);
        var debtor = (Guid)_db.Scalar("SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p0", manproc);
        _db.Execute("UPDATE Deptor SET previous_fio_list = 'null' WHERE deptor_id = @p0", debtor);
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try { Assert.Empty(DebtorData.GerPreviousFIOList(DeptorBO.GetById(debtor).Deptor[0])); }
            finally { DB.g_Connection = null; }
        }
    }

    [Fact]
    public void A_bonus_contract_without_regularity_counts_as_one_time_pay()
    {
        var manproc = _db.Procedure(Guid.NewGuid(), "Иванов Иван Иванович", 10);
        _db.Insert("ManagerProcedureTeam", ("team_id", Guid.NewGuid()), ("manproc_id", manproc), ("is_organization", false),
            ("lastname", "Петров"), ("firstname", "Пётр"), ("amount", 1000m));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var team = ManagerTeamData.Collect(manproc);
                Assert.Equal("Петров Пётр", Assert.Single(team.Специалисты).Наименование);
                Assert.Equal(string.Format("Единовременно: {0:#,#.00} руб.", 1000m), team.Размер_итого_единовременно);
            }
            finally { DB.g_Connection = null; }
        }
    }
    [Fact]
    public void The_unpaid_debt_after_completed_enforcement_is_less_the_repaid_and_exacted_sums()
    {
        _db.WriteSettings();
        var manproc = _db.Procedure(Guid.NewGuid(), "Иванов Иван Иванович", 10);
        _db.Insert("DeptorsDebt", ("ID", Guid.NewGuid()), ("manproc_id", manproc), ("DebitorName", "ООО Дебитор"), ("in_report", true),
            ("Summ", 1000.0), ("sum_repaid_debtor", 200.0), ("ExactSumm", 300m),
            ("debt_executive_documents", "{\"IsEnforcementProceedingsCompleted\":true,\"EndReason\":\"п. 1\"}"));

        var section = JObject.FromObject(DataReportRenderController.Сведения_о_дебиторке(new ManagerReportPreviewDataBuffer(manproc)));
        var note = (string)section.SelectToken("Сведения_о_процедуре.Процедура_РИ.Сведения_о_дебиторке.Дебиторка[0].Примечание");
        Assert.Contains("непогашенной задолженности 500 ", note.Replace("<br/>", " "));
    }
}
