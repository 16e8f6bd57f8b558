using System;
using GARTARO.Data.CS.EFRSB;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The EFRSB final report's data: a company's procedure, its manager, court and estate are read
/// from the database, the land plot with its cadastral number as the note the helper page shows.
/// </summary>
public class EfrsbFinalReportTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public EfrsbFinalReportTests(SchemaDatabase db)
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
            ("assigned_manager_date", new DateTime(2024, 1, 10)), ("procedure_finish", new DateTime(2024, 7, 10)));
        _db.Insert("ItemList", ("item_id", Guid.NewGuid()), ("manproc_id", _manproc),
            ("group_id", DBCommon.GetGuid(DBCommon.SystemItemGroups.Земельный_участок)), ("name", "Участок"),
            ("price_permanent", 1000.0), ("price_estimation", 1500.0), ("json", "{\"KadastrNumber\":\"77:01:0001\"}"));
        _db.WriteSettings();
    }

    [Fact]
    public void The_report_reads_the_procedure_and_notes_the_land_plot_by_its_cadastral_number()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var model = ReportData.GetReportData(_manproc);
                var item = Assert.Single(model.ItemList);
                Assert.Equal("кадастровый номер: 77:01:0001", item.Note);
                Assert.Equal("Наблюдение", model.Procedure.ProcedureName);
                Assert.Equal("Иванов Иван Иванович", model.Manager.FullName);
                Assert.Equal("Арбитражный суд г. Москвы", model.Procedure.Court);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
