using System;
using GARTARO.Data.CS.ProcedureRegister;
using GARTARO.Data.CS.ProcedureRegister.BO;
using Npgsql;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using Xunit;

/// <summary>
/// A procedure registration starts by writing a draft debtor and a draft procedure, and a cancelled
/// registration deletes them again; a registration with a debtor not yet in the database writes it.
/// </summary>
public class ProcedureRegisterTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ProcedureRegisterTests(SchemaDatabase db) { _db = db; }

    static long Count(NpgsqlConnection conn, string sql, Guid id)
    {
        using (var cmd = new NpgsqlCommand(sql, conn))
        {
            cmd.Parameters.AddWithValue("id", id);
            return (long)cmd.ExecuteScalar();
        }
    }

    [Fact]
    public void The_drafts_are_written_for_the_manager_and_removed_when_the_registration_is_cancelled()
    {
        var manager = Guid.NewGuid();
        var organisation = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"));
        // The draft procedure takes the first contact that is not a court.
        _db.Insert("Contact", ("contact_id", Guid.NewGuid()), ("type_id", new Guid("00000002-0000-0000-0000-000000000000")));
        _db.Insert("Contact", ("contact_id", organisation), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
        using (var conn = _db.Open())
        {
            var drafts = new ProcedureCreateBO(conn, manager).CreateTempRecords();

            Assert.Equal(manager, drafts.ManagerId);
            Assert.Equal(1, Count(conn, "SELECT count(*) FROM Deptor WHERE deptor_id = @id AND inn = '000000000'", drafts.DebtorId));
            using (var cmd = new NpgsqlCommand("SELECT deptor_id, manager_id, contact_id FROM ManagerProcedure WHERE manproc_id = @id", conn))
            {
                cmd.Parameters.AddWithValue("id", drafts.ManProcId);
                using (var r = cmd.ExecuteReader())
                {
                    Assert.True(r.Read());
                    Assert.Equal(drafts.DebtorId, r.GetGuid(0));
                    Assert.Equal(manager, r.GetGuid(1));
                    Assert.Equal(organisation, r.GetGuid(2));
                }
            }

            new ProcedureDeleteBO(conn).DeleteTempRecords(drafts);

            Assert.Equal(0, Count(conn, "SELECT count(*) FROM ManagerProcedure WHERE manproc_id = @id", drafts.ManProcId));
            Assert.Equal(0, Count(conn, "SELECT count(*) FROM Deptor WHERE deptor_id = @id", drafts.DebtorId));

            // A debtor that was already in the database when the registration found it stays.
            var again = new ProcedureCreateBO(conn, manager).CreateTempRecords();
            again.IsDebtorAlreadyExist = true;
            new ProcedureDeleteBO(conn).DeleteTempRecords(again);

            Assert.Equal(0, Count(conn, "SELECT count(*) FROM ManagerProcedure WHERE manproc_id = @id", again.ManProcId));
            Assert.Equal(1, Count(conn, "SELECT count(*) FROM Deptor WHERE deptor_id = @id", again.DebtorId));
        }
    }

    [Fact]
    public void Without_a_contact_to_link_the_registration_does_not_start()
    {
        using (var empty = new SchemaDatabase())
        using (var conn = empty.Open())
        {
            var error = Assert.Throws<Exception>(() => new ProcedureCreateBO(conn, Guid.NewGuid()));
            Assert.Equal("Произошла ошибка при получении первой записи в таблице контрагентов", error.Message);
        }
    }

    [Fact]
    public void A_new_debtor_is_registered_with_its_director()
    {
        // The program's start sets the Russian culture, in which the registration writes its dates as text.
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ru-RU");
        Guid manager = Guid.NewGuid(), user = Guid.NewGuid();
        var bankruptcy = new Guid("00000005-0000-0000-0000-000000000000");
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Пётр"), ("middlename", "Сергеевич"), ("inn", "770000000001"),
            ("sex", true), ("phone", ""), ("celphone", ""), ("fax", ""), ("a_index", ""), ("a_region", ""), ("a_city", ""), ("a_address", ""),
            ("passport_series", ""), ("passport_number", ""), ("passport_given", ""));
        _db.Insert("UserList", ("user_id", user), ("manager_id", manager), ("login", "ivanov"));
        var info = new CourtProcedureInfo
        {
            ManagerId = manager, ProcedureType = bankruptcy, CourtID = Guid.NewGuid(), OrderNumber = "А40-1/2024",
            OrderDate = new DateTime(2024, 1, 15).ToShortDateString(), FinishDate = new DateTime(2024, 4, 15).ToShortDateString(), Cost = "30000",
            Debtor = new CourtDebtorInfo
            {
                FullName = "Общество с ограниченной ответственностью «Лютик»", ShortName = "ООО Лютик", Inn = "7700000099",
                Address = new OBVEVO.Domain.Address.Address { RegionCode = "77", City = "Москва" },
                LeaderType = DebtorLeaderType.Physical, LeaderLastName = "Сидоров", LeaderFirstName = "Пётр", LeaderMiddleName = "Ильич"
            }
        };

        using (var conn = _db.Open())
        {
            new ProcedureRegisterBO(conn, info.ManagerId).RegisterNewProcedure(info, user, false);

            using (var cmd = new NpgsqlCommand("SELECT d.manager_lastname, d.manager_firstname, d.manager_middlename, d.manager_type, mp.procedure_start " +
                "FROM Deptor d JOIN ManagerProcedure mp ON mp.deptor_id = d.deptor_id WHERE mp.manproc_id = @id", conn))
            {
                cmd.Parameters.AddWithValue("id", info.ManProcId);
                using (var r = cmd.ExecuteReader())
                {
                    Assert.True(r.Read());
                    Assert.Equal(new object[] { "Сидоров", "Пётр", "Ильич", 1, new DateTime(2024, 1, 15) }, new[] { r[0], r[1], r[2], r[3], r[4] });
                }
            }
        }
    }
}
