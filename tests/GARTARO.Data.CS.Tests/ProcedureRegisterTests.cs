using System;
using GARTARO.Data.CS.ProcedureRegister.BO;
using Npgsql;
using Xunit;

/// <summary>
/// A procedure registration starts by writing a draft debtor and a draft procedure, and a cancelled
/// registration deletes them again.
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
}
