using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using GARTARO.Data.CS.FileStorage.BO;
using GARTARO.Data.CS.ProcedureRegister;
using Npgsql;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using Xunit;

/// <summary>
/// A registered procedure gets its system account groups, each with an opening zero operation, and,
/// for a court procedure with a fee, the manager's fee month by month as current claims, and its
/// folders in the file storage.
/// </summary>
public class ProcedureEnvironmentTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ProcedureEnvironmentTests(SchemaDatabase db) { _db = db; }

    static List<object[]> Rows(NpgsqlConnection conn, string sql, Guid id)
    {
        var rows = new List<object[]>();
        using (var cmd = new NpgsqlCommand(sql, conn))
        {
            cmd.Parameters.AddWithValue("id", id);
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                {
                    var row = new object[r.FieldCount];
                    r.GetValues(row);
                    rows.Add(row);
                }
        }
        return rows;
    }

    [Fact]
    public void Accounts_and_the_managers_monthly_fee_are_created()
    {
        Guid manager = Guid.NewGuid(), user = Guid.NewGuid(), debtor = Guid.NewGuid(), manproc = Guid.NewGuid();
        var bankruptcy = new Guid("00000005-0000-0000-0000-000000000000");
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Пётр"), ("middlename", "Сергеевич"), ("inn", "770000000001"),
            ("sex", true), ("phone", ""), ("celphone", ""), ("fax", ""), ("a_index", ""), ("a_region", ""), ("a_city", ""), ("a_address", ""),
            ("passport_series", ""), ("passport_number", ""), ("passport_given", ""));
        _db.Insert("UserList", ("user_id", user), ("manager_id", manager), ("login", "ivanov"));
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("manager_id", manager), ("deptor_id", debtor), ("procedure_id", bankruptcy));
        var info = new CourtProcedureInfo
        {
            ManProcId = manproc, ManagerId = manager, ProcedureType = bankruptcy, Cost = "30000",
            DateResolution = new DateTime(2024, 1, 15).ToString(CultureInfo.CurrentCulture),
            FinishDate = new DateTime(2024, 4, 15).ToString(CultureInfo.CurrentCulture),
            Debtor = new CourtDebtorInfo { Id = debtor, ShortName = "ООО Ромашка" }
        };

        using (var conn = _db.Open())
        {
            var registration = new ProcedureRegisterBO(conn, manager);
            registration.CreateEnvironment(info, user);
            var folder = new FileStorageBO(conn).GetProcedureFolder(manproc);
            Assert.True(Directory.Exists(Path.Combine(folder, "Корреспонденция", "Входящие")));
            registration.DeleteProcedureFolder(manproc);
            Assert.False(Directory.Exists(folder));

            var accounts = Rows(conn, "SELECT account_name, account_group, is_main FROM Account WHERE manproc_id = @id ORDER BY account_group", manproc);
            Assert.Equal(new[] { "Собственные средства АУ", "Основной", "Касса", "Залоговый", "Задатки" }, accounts.ConvertAll(a => (string)a[0]));
            Assert.Equal(new object[] { 0, 1, 2, 3, 4 }, accounts.ConvertAll(a => a[1]));
            Assert.Equal(5, Rows(conn, "SELECT t.transaction_id FROM AccountTransaction t JOIN Account a ON a.account_id = t.account_id " +
                "WHERE a.manproc_id = @id AND t.amount = 0 AND t.transaction_type = 5", manproc).Count);

            var fees = Rows(conn, "SELECT c.claim_sum FROM CreditorClaim c JOIN CreditorRegistry r ON r.registry_id = c.registry_id " +
                "WHERE r.manproc_id = @id ORDER BY c.claim_date", manproc);
            Assert.Equal(4, fees.Count);
            Assert.Equal(30000m / 31 * 17, Convert.ToDecimal(fees[0][0]), 2);
            Assert.Equal(30000m, Convert.ToDecimal(fees[1][0]));
            Assert.Equal(30000m / 30 * 14, Convert.ToDecimal(fees[3][0]), 2);
        }
    }
}
