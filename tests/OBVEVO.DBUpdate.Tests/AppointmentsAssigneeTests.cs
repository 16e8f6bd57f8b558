using System;
using OBVEVO.DBUpdate.AppointmentUpdate;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The 3.230 appointments update (enterprise edition) makes the superuser the author and assignee of the tasks
/// created in a procedure, and gives each task its status by its end date.
/// </summary>
public class AppointmentsAssigneeTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public AppointmentsAssigneeTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void Procedure_tasks_get_the_superuser_as_author_and_assignee()
    {
        Guid superuser = Guid.NewGuid(), procedure = Guid.NewGuid(), manager = Guid.NewGuid(), task = Guid.NewGuid();
        _db.Insert("UserList", ("user_id", superuser), ("login", "admin"), ("password", ""), ("fullname", "Администратор"), ("position", ""),
            ("email", ""), ("notify_about_task", false), ("accesslevel", 1));
        _db.Insert("Manager", ("manager_id", manager));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("manager_id", manager));
        _db.Insert("Appointments", ("appointment_id", task), ("manproc_id", procedure), ("author_id", Guid.Empty),
            ("appointment_date", new DateTime(2024, 5, 1)), ("type", (short)1), ("done", false));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                new UpdateAppointmentsAssigneeAndHistories32300(new DateTime(2024, 1, 1), true).Update(conn, null);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }

        using (var conn = _db.Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = "SELECT author_id, assignee_id, histories FROM Appointments";
            using (var r = cmd.ExecuteReader())
            {
                Assert.True(r.Read());
                Assert.Equal(superuser, r.GetGuid(0));
                Assert.Equal(superuser, r.GetGuid(1));
                Assert.Equal("[]", r.GetString(2));
            }
        }
    }
}
