using System;
using OBVEVO.Data;
using OBVEVO.DBUpdate;
using OBVEVO.DBUpdate.AppointmentUpdate;
using OBVEVO.DBUpdate.PGPermissionsUpdate;
using Xunit;

/// <summary>The steps that go through the data layer's business objects and the PostgreSQL-only step.</summary>
public class ProcedureStepTests
{
    const string Procedures =
        "CREATE TABLE Manager (manager_id uuid PRIMARY KEY, firstname text, lastname text, middlename text);" +
        "CREATE TABLE ProcedureList (procedure_id uuid PRIMARY KEY, name text, readablename text, shortname text, parent_id uuid);" +
        "CREATE TABLE Deptor (deptor_id uuid PRIMARY KEY, name text);" +
        "CREATE TABLE ManagerProcedure (manproc_id uuid PRIMARY KEY, manager_id uuid, deptor_id uuid, procedure_id uuid, " +
        "procedure_start timestamp, verdict_id text, closed boolean);";

    static (Guid procedure, Guid deptor) AddProcedure(SchemaDatabase db, Guid type)
    {
        Guid deptor = Guid.NewGuid(), procedure = Guid.NewGuid();
        db.Execute("INSERT INTO Deptor VALUES (@p0, 'ООО Ромашка')", deptor);
        db.Execute("INSERT INTO ManagerProcedure VALUES (@p0, gen_random_uuid(), @p1, @p2, '2020-01-10', 'А40-1/2020', FALSE)", procedure, deptor, type);
        return (procedure, deptor);
    }

    [Fact]
    public void ActionsPlannedByHandBecomeTasksOnce()
    {
        using (var db = new SchemaDatabase(Procedures +
            "CREATE TABLE ActionList (action_id uuid PRIMARY KEY, procedure_id uuid, manproc_id uuid, name text, description text, recommendations text, " +
            "priority int, deadline int, from_date text);" +
            "CREATE TABLE ActionStatus (action_id uuid, manproc_id uuid, planned_date timestamp, done_action boolean);" +
            "CREATE TABLE Appointments (appointment_id uuid PRIMARY KEY, author_id uuid, short_description text, description text, manproc_id uuid, " +
            "debtor_id uuid, notes text, law_text text, done boolean, type int, debtor text, ref_id uuid, tag int, priority int, " +
            "appointment_date timestamp, casenumber text)"))
        {
            Guid type = Guid.NewGuid();
            var (procedure, deptor) = AddProcedure(db, type);
            Guid manual = Guid.NewGuid(), computed = Guid.NewGuid(), done = Guid.NewGuid(), foreign = Guid.NewGuid();
            db.Execute("INSERT INTO ActionList VALUES (@p0, @p3, NULL, 'Инвентаризация', 'ст. 129', 'Провести инвентаризацию', 2, 0, NULL), " +
                       "(@p1, @p3, NULL, 'Публикация', 'ст. 128', 'Опубликовать', 1, 1, 'procedure_start'), " +
                       "(@p2, @p3, NULL, 'Уведомление', 'ст. 64', 'Уведомить', 1, 0, NULL), " +
                       "(@p4, @p3, gen_random_uuid(), 'Чужое', '', '', 1, 0, NULL)", manual, computed, done, type, foreign);
            db.Execute("INSERT INTO ActionStatus VALUES (@p0, @p3, '2020-02-15', FALSE), (@p1, @p3, '2020-02-20', FALSE), (@p2, @p3, '2020-02-25', TRUE), (@p4, @p3, '2020-02-26', FALSE)",
                manual, computed, done, procedure, foreign);

            new UpdateAppointments().Update(db.Connection);
            new UpdateAppointments().Update(db.Connection);

            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM Appointments"));
            Assert.Equal(manual, db.Scalar("SELECT ref_id FROM Appointments WHERE manproc_id = @p0 AND debtor_id = @p1 " +
                "AND appointment_date = '2020-02-15' AND short_description = 'Инвентаризация' AND description = 'Провести инвентаризацию' " +
                "AND law_text = 'ст. 129' AND debtor = 'ООО Ромашка' AND casenumber = 'А40-1/2020' AND type = 1 AND NOT done", procedure, deptor));
        }
    }

    [Fact]
    public void AccountNamedMainBecomesTheMainAccountOfItsProcedure()
    {
        using (var db = new SchemaDatabase("CREATE TABLE Account (account_id uuid PRIMARY KEY, manproc_id uuid, account_name text, is_main boolean)"))
        {
            Guid procedure = Guid.NewGuid(), main = Guid.NewGuid(), single = Guid.NewGuid();
            db.Execute("INSERT INTO Account VALUES (gen_random_uuid(), @p0, 'Касса', FALSE), (@p1, @p0, 'Основной счёт', FALSE), (@p2, gen_random_uuid(), 'Расчётный', FALSE)",
                procedure, main, single);
            DB.g_Connection = db.Connection;
            try
            {
                new Update394To3941().Update(db.Connection);
            }
            finally
            {
                DB.g_Connection = null;
            }

            Assert.Equal(2L, db.Scalar("SELECT count(*) FROM Account WHERE is_main"));
            Assert.Equal(true, db.Scalar("SELECT is_main FROM Account WHERE account_id = @p0", main));
            Assert.Equal(true, db.Scalar("SELECT is_main FROM Account WHERE account_id = @p0", single));
        }
    }

    [Fact]
    public void RoleMissingRightsOnATableGetsAllFour()
    {
        string role = "ama_user_" + Guid.NewGuid().ToString("N").Substring(0, 8);
        using (var db = new SchemaDatabase("CREATE TABLE Contact (contact_id uuid); CREATE TABLE Deptor (deptor_id uuid)"))
        {
            db.Execute("CREATE ROLE " + role);
            try
            {
                db.Execute("GRANT SELECT ON Contact TO " + role);

                new PermissionsUpdate().Update(db.Connection, null);

                foreach (var right in new[] { "SELECT", "INSERT", "UPDATE", "DELETE" })
                    Assert.Equal(true, db.Scalar("SELECT has_table_privilege(@p0, 'deptor', @p1)", role, right));
                db.Execute("DROP OWNED BY " + role);
            }
            finally
            {
                db.Execute("DROP ROLE " + role);
            }
        }
    }
}
