using System;
using GARTARO.Data.CS.EFRSB;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The EFRSB final report of a procedure whose term was extended: an extension stored without an
/// end date still lets the report be read.
/// </summary>
public class ReportModelEFRSBTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public ReportModelEFRSBTests(SchemaDatabase db)
    {
        _db = db;
        Guid deptor = Guid.NewGuid(), manager = Guid.NewGuid(), court = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"), ("inn", "7700000000"),
            ("post_index", "101000"), ("region1", "г. Москва"), ("city", ""), ("a_address", "ул. Мира, 1"),
            ("post_index2", ""), ("region2", ""), ("city2", ""), ("a_address2", ""));
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Иван"), ("middlename", "Иванович"),
            ("a_index", "101000"), ("a_region", "г. Москва"), ("a_city", ""), ("a_address", "ул. Мира, 2"), ("corresp_address_json", "{}"));
        _db.Insert("Contact", ("contact_id", court), ("lastname", "Арбитражный суд г. Москвы"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manproc), ("deptor_id", deptor), ("manager_id", manager),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)), ("contact_id", court),
            ("verdict_def_id", "А40-1/2024"), ("procedure_start", new DateTime(2024, 1, 10)),
            ("assigned_manager_date", new DateTime(2024, 1, 10)), ("procedure_finish", new DateTime(2024, 7, 10)),
            ("procedure_continue", new DateTime(2024, 10, 10)), ("procedure_continue_history_json", "[{\"CourtDocDate\":\"05.03.2024\",\"ProcedureContinueDate\":\"\"}]"));
        _db.WriteSettings();
    }

    [Fact]
    public void An_extension_stored_without_an_end_date_is_read_with_its_court_date()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var extension = Assert.Single(ReportData.GetReportData(_manproc).Procedure.ProcedureContinueHistory);
                Assert.Equal(new DateTime(2024, 3, 5), extension.CourtDocDate);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
