using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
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

    class Executer : BaseDAOCommandExecuter<object>
    {
        protected override IDbConnection GetConnection() => DbConnectionUtils.GetConnectionByConfig();
        public int Run(IDbTransaction transaction, params string[] sql) =>
            ExecuteNonQuery(sql.Select(s => new KeyValuePair<string, IEnumerable<ParameterInfo>>(s, null)), transaction);
    }

    class Adapter : BaseDAOAdapter<DataSet>
    {
        protected override IDbConnection GetConnection() => DbConnectionUtils.GetConnectionByConfig();
        protected override IDbDataAdapter GetAdapter(IDbConnection connection) => DbProviderFactories.GetFactory((DbConnection)connection).CreateDataAdapter();
        public DataSet Run(DataSet ds, string sql, IEnumerable<ParameterInfo> parameters, IDbTransaction transaction) => ExecuteSqlForDS(ds, sql, parameters, transaction);
    }

    static object Scalar(IDbConnection conn, string sql)
    {
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = sql;
            return cmd.ExecuteScalar();
        }
    }

    [Fact]
    public void Statements_run_in_the_callers_transaction_are_rolled_back_with_it()
    {
        using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
        {
            Scalar(conn, "CREATE TEMP TABLE batch_rows (n int)");
            var transaction = conn.BeginTransaction();
            Assert.Equal(2, new Executer().Run(transaction, "INSERT INTO batch_rows VALUES (1)", "INSERT INTO batch_rows VALUES (2)"));
            transaction.Rollback();
            Assert.Equal(0L, Convert.ToInt64(Scalar(conn, "SELECT count(*) FROM batch_rows")));
        }
    }

    [Fact]
    public void Update_sends_the_modified_rows_when_another_table_has_none()
    {
        using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
        {
            Scalar(conn, "CREATE TEMP TABLE upd_rows (id int PRIMARY KEY, name text); INSERT INTO upd_rows VALUES (1, 'a')");
            var ds = new DataSet();
            var rows = ds.Tables.Add("upd_rows");
            rows.Columns.Add("id", typeof(int));
            rows.Columns.Add("name", typeof(string));
            rows.Rows.Add(1, "a").AcceptChanges();
            ds.Tables.Add("untouched").Columns.Add("id", typeof(int));
            rows.Rows[0]["name"] = "b";
            var parameters = new[]
            {
                new ParameterInfo { Name = "@name", DbType = DbType.String, SourceColumn = "name" },
                new ParameterInfo { Name = "@id", DbType = DbType.Int32, SourceColumn = "id" },
            };
            var transaction = conn.BeginTransaction();
            new Adapter().Run(ds, "UPDATE upd_rows SET name = @name WHERE id = @id", parameters, transaction);
            transaction.Commit();
            Assert.Equal("b", Scalar(conn, "SELECT name FROM upd_rows WHERE id = 1"));
        }
    }
}
