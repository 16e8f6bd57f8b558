using System;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report;
using GARTARO.Subsidiary.Data.BO;
using OBVEVO.Data;
using OBVEVO.Domain.Procedures;
using Xunit;

/// <summary>
/// The manager's report's subsidiary-liability section (ManagerReportData, as the report page asks
/// for it again once the subsidiary form is closed) lists the claims of the older list, which the
/// procedure keeps as one JSON field written by the subsidiary module.
/// </summary>
public class ManagerReportOldSubsidiaryTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ManagerReportOldSubsidiaryTests(SchemaDatabase db)
    {
        _db = db;
    }

    [Fact]
    public void The_subsidiary_section_lists_the_older_claims_persons_date_sum_and_result()
    {
        var manproc = _db.Procedure(Guid.NewGuid(), "ООО Должник", (int)DBCommon.ManagerProcedureType.CompetitiveProceedingsNew);
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                new ProsecutionBO(conn, manproc).UpdateOldProsecutions(new[] { new SubsidiaryInfo { Номер = 1, ПривлечённыеЛица = "Иванов И.И., Петров П.П.",
                    ДатаТребований = new DateTime(2019, 3, 15), СуммаТребований = 1500m, Результат = "Привлечь к субсидиарной ответственности" } });

                var section = ManagerReportData.SubsidiaryDataCollect(manproc);

                var claim = Assert.Single(section.Список_субсидиарок);
                Assert.Equal(new[] { "Иванов И.И.", "Петров П.П." }, claim.Привлечённые_лица.Select(p => p.Наименование));
                Assert.Equal(new DateTime(2019, 3, 15).ToShortDateString(), claim.Дата_требований);
                Assert.Equal("Привлечь к субсидиарной ответственности", claim.Результат);
                Assert.Equal(string.Format("{0:0.00}", 1500m), section.Сумма_требований);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void The_subsidiary_total_in_thousands_is_the_sum_of_the_shown_claims()
    {
        var manproc = _db.Procedure(Guid.NewGuid(), "ООО Должник", (int)DBCommon.ManagerProcedureType.CompetitiveProceedingsNew);
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                new ProsecutionBO(conn, manproc).UpdateOldProsecutions(new[] { new SubsidiaryInfo { Номер = 1, ПривлечённыеЛица = "Иванов И.И.",
                    ДатаТребований = new DateTime(2019, 3, 15), СуммаТребований = 1000.50m, Результат = "Привлечь к субсидиарной ответственности" } });

                // 1000.50 is 1.0005 in thousands: the claim shows 1.001, and the total must too.
                var section = BankStatementImport.SubsidiaryReportBuilder.BuildSubsidiaryReport(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manproc).ManagerProcedure[0], true);

                Assert.Equal(string.Format("{0:0.000}", 1.001m), Assert.Single(section.Список_субсидиарок).Сумма_требований);
                Assert.Equal(string.Format("{0:0.000}", 1.001m), section.Сумма_требований);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
