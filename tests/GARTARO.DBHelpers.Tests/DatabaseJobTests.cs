using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.ActionLog.Controllers;
using GARTARO.ActionLog.DAO;
using GARTARO.DBHelpers;
using GARTARO.NameDeclension.Data;
using OBVEVO.Domain.Declension;
using Xunit;

public class DatabaseJobTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public DatabaseJobTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    [Fact]
    public void Connection_by_settings_file_opens_the_PostgreSQL_database_it_names()
    {
        Assert.True(DbConnectionUtils.IsDbPg());
        using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = "SELECT current_database()";
            Assert.Equal(_db.Name, cmd.ExecuteScalar());
        }
    }

    [Fact]
    public void Action_log_record_is_written_and_dates_the_procedure_log()
    {
        var manProcId = Guid.NewGuid();
        var changed = new DateTime(2024, 3, 5, 10, 30, 0);
        using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
        {
            var model = ActionLogController.GetDbModel(manProcId, Guid.NewGuid(), "Изменение", "Должник", "Изменён адрес", "Deptor", dateChange: changed);
            Assert.True(ActionLogController.CreateNewRecordInDB(conn, model));

            var dao = new ActionLogDAO(conn);
            Assert.Equal(changed, dao.GetFirstUserActionLog(new[] { new List<Guid> { manProcId } }));
            // A procedure with no record keeps the one-week-back default.
            Assert.True(dao.GetFirstUserActionLog(new[] { new List<Guid> { Guid.NewGuid() } }) > DateTime.Now.AddDays(-8));
        }
    }

    [Fact]
    public void Name_declension_is_stored_under_a_new_id_then_updated_and_read_back()
    {
        using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
        {
            var dao = DeclensionDAOFactory.CreateForPerson(conn);
            var info = new DeclensionFIOInfo();
            info.Genitive.Lastname = "Петровой";
            var id = Guid.Empty;
            dao.AddOrUpdate(info, ref id);
            Assert.NotEqual(Guid.Empty, id);

            info.Genitive.Lastname = "Петровых";
            var sameId = id;
            dao.AddOrUpdate(info, ref sameId);
            Assert.Equal(id, sameId);
            Assert.Equal("Петровых", dao.GetById(id).Genitive.Lastname);
            Assert.Null(dao.GetById(Guid.NewGuid()));
        }
    }
}
