using System;
using System.Linq;
using GARTARO.MassReport.Core;
using GARTARO.MassReport.Data;
using OBVEVO.Domain.MassReport;
using OBVEVO.SharpUtils;
using Xunit;

public class MassReportTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manager = Guid.NewGuid(), _user = Guid.NewGuid();
    readonly Guid _stored, _empty;
    readonly Quarter _quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);

    public MassReportTests(SchemaDatabase db)
    {
        _db = db;
        _db.Insert("UserList", ("user_id", _user), ("login", "ivanova"));
        Guid Procedure(Guid manager, string last, string first, string middle, string type, bool closed)
        {
            var debtor = Guid.NewGuid();
            var manproc = Guid.NewGuid();
            _db.Insert("Deptor", ("deptor_id", debtor), ("last_name", last), ("first_name", first), ("middle_name", middle), ("inn", "500100732259"), ("category", "Физическое лицо"));
            _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("manager_id", manager), ("deptor_id", debtor), ("procedure_id", Guid.Parse(type)), ("closed", closed));
            return manproc;
        }
        const string restructuring = "00000009-0000-0000-0000-000000000000", sale = "0000000a-0000-0000-0000-000000000000", observation = "00000001-0000-0000-0000-000000000000";
        _stored = Procedure(_manager, "Петров", "Иван", "Сергеевич", sale, false);
        _empty = Procedure(_manager, "Анисимова", "Ольга", "Павловна", restructuring, false);
        Procedure(_manager, "Закрытов", "Пётр", "Ильич", sale, true);          // closed procedure
        Procedure(_manager, "Юрлицо", "", "", observation, false);             // not a citizen's procedure type
        Procedure(Guid.NewGuid(), "Чужой", "Олег", "Олегович", sale, false);   // another manager's
        _db.Insert("Report", ("manproc_id", _stored), ("user_id", _user), ("period_start_date", _quarter.StartDate), ("period_end_date", _quarter.EndDate),
            ("status", ((int)ReportStatus.Stored).ToString()), ("stored_date", DateTime.Today), ("file_name", "2024_2кв_Петров"));
    }

    [Fact]
    public void Quarter_list_holds_the_manager_s_open_citizen_procedures_with_their_reports()
    {
        using (var conn = _db.Open())
        {
            var content = new MassReportController(new MassReportDAO(conn), false, _user, _manager, null).GetContent();

            Assert.Equal(QuarterHelper.GetPastQuartersForCurrentDate(DateTime.Now).Count + 8, content.quarters.Count);
            Assert.Null(content.managers);
            Assert.Equal(new[] { _empty, _stored }, content.reports.Select(r => r.ManProcId));
            var stored = content.reports.Single(r => r.ManProcId == _stored);
            Assert.Equal(ReportStatus.Stored, stored.Status);
            Assert.Equal("ivanova", stored.Author);
            Assert.Equal("Петров И. С.", stored.DebtorName);
            Assert.Equal(ReportStatus.None, content.reports.Single(r => r.ManProcId == _empty).Status);
        }
    }

    [Fact]
    public void Status_filter_picks_reports_not_yet_made()
    {
        using (var conn = _db.Open())
        {
            var controller = new MassReportController(new MassReportDAO(conn), false, _user, _manager, null);
            var notMade = controller.GetFilteredReportList(new MassReportFiltering { Quarter = _quarter, StatusFilter = ReportStatus.None });
            Assert.Equal(_empty, Assert.Single(notMade).ManProcId);
            var stored = controller.GetFilteredReportList(new MassReportFiltering { Quarter = _quarter, StatusFilter = ReportStatus.Stored });
            Assert.Equal(_stored, Assert.Single(stored).ManProcId);
        }
    }

    [Fact]
    public void A_report_saved_with_no_period_end_updates_the_current_quarter_s_row()
    {
        using (var conn = _db.Open())
        {
            var dao = new MassReportDAO(conn);
            dao.CreateOrUpdate(new Report { ManProcId = _stored, Status = ReportStatus.Ready, StoredDate = DateTime.Today, ReadyDate = DateTime.Today, FileName = "2024_2кв_Петров", AttachmentsJson = "[]" }, _user);
            Assert.Equal(ReportStatus.Ready, dao.GetByCustomKey(_stored, _quarter.EndDate).Status);
        }
    }
}
