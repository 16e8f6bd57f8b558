using System;
using GARTARO.Data.CS.EFRSB;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The EFRSB final report's postal address of the manager: the correspondence address as the manager card saved it
/// from the address dialog (address.index.html's JSON in corresp_address_json) is read for its full text.
/// </summary>
public class EfrsbReportManagerAddressTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public EfrsbReportManagerAddressTests(SchemaDatabase db) => _db = db;

    [Fact]
    public void The_report_takes_the_managers_post_address_from_the_address_the_dialog_saved()
    {
        Guid manproc = Guid.NewGuid(), deptor = Guid.NewGuid(), manager = Guid.NewGuid(), court = Guid.NewGuid();
        const string saved = "{\"индекс\":\"170100\",\"субъект\":{\"text\":\"\",\"id\":\"\"},\"район\":{\"text\":\"\",\"id\":\"\"}," +
            "\"город\":{\"text\":\"г. Тверь\",\"id\":\"\"},\"улица\":{\"text\":\"ул. Советская\",\"id\":\"\"},\"дом\":\"1\"," +
            "\"корпус\":\"\",\"квартира\":\"\",\"полныйАдрес\":\"170100, г. Тверь, ул. Советская, 1\"}";
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"), ("post_index", "101000"), ("region1", "г. Москва"),
            ("city", ""), ("a_address", "ул. Мира, 1"));
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Иван"), ("middlename", "Иванович"),
            ("a_index", "101000"), ("a_region", "г. Москва"), ("a_city", ""), ("a_address", "ул. Мира, 2"), ("corresp_address_json", saved));
        _db.Insert("Contact", ("contact_id", court), ("lastname", "Арбитражный суд Тверской области"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", deptor), ("manager_id", manager),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)), ("contact_id", court),
            ("verdict_def_id", "А66-1/2024"), ("procedure_start", new DateTime(2024, 1, 10)),
            ("assigned_manager_date", new DateTime(2024, 1, 10)), ("procedure_finish", new DateTime(2024, 7, 10)));
        _db.WriteSettings();
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                Assert.Equal("170100, г. Тверь, ул. Советская, 1", ReportData.GetReportData(manproc).Manager.PostAddress);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
