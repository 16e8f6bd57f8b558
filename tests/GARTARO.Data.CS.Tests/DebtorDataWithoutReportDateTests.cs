using System;
using GARTARO.Data.CS.ManagerProcedure.Report;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// The debtor section collected without a report date (the manager-procedure entry point and the attached
/// documents use it) for a citizen: the residence line and every bank account of the debtor.
/// </summary>
public class DebtorDataWithoutReportDateTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public DebtorDataWithoutReportDateTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_citizen_without_a_registration_address_is_listed_with_the_accounts_opened_on_a_date()
    {
        Guid manager = Guid.NewGuid(), bank = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"));
        int type = (int)DBCommon.ManagerProcedureType.PropertyRealization;
        var manproc = _db.Procedure(manager, "Иванов Иван Иванович", type);
        var debtor = (Guid)_db.Scalar("SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p0", manproc);
        _db.Execute("UPDATE Deptor SET category = @p0, fullname = name, last_name = 'Иванов', first_name = 'Иван', middle_name = 'Иванович', " +
            "region2 = 'г. Тула' WHERE deptor_id = @p1", DeptorBO.PhysicalCategory, debtor);
        _db.Insert("Contact", ("contact_id", bank), ("type_id", DBCommon.GetGuid(DBCommon.ContactType.Bank)), ("lastname", "ПАО Банк"),
            ("post_index", "117312"), ("region1", "Москва"), ("city", "Москва"), ("a_address", "ул. Вавилова, 19"));
        _db.Insert("DeptorAccount", ("deptor_account_id", Guid.NewGuid()), ("deptor_id", debtor), ("account_contact_id", bank),
            ("account", "40817810000000000001"), ("open_date", new DateTime(2024, 4, 1)), ("is_close", false), ("is_blocked", false), ("is_active", true), ("account_type", 1L));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var data = ManagerReportData.DebtorDataCollect(manproc, debtor, new Guid(type, 0, 0, new byte[8]));

                Assert.Equal("Фактическое место жительства: г. Тула", data.Юридический_адрес);
                Assert.Equal(new DateTime(2024, 4, 1).ToShortDateString(), Assert.Single(data.Счета_должника).Дата_открытия_счета);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
