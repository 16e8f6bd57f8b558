using System;
using System.IO;
using Npgsql;

/// <summary>
/// A fresh PostgreSQL database made from the program's schema (OBVEVO.Data/src/Schema/ama-pg.sql) on the
/// server named by AMA_TEST_PG*; dropped at the end. Values go in as parameters.
/// </summary>
public sealed class SchemaDatabase : IDisposable
{
    static string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
    public static readonly string Host = Env("AMA_TEST_PGHOST", "localhost"), Port = Env("AMA_TEST_PGPORT", "5432"),
        User = Env("AMA_TEST_PGUSER", "postgres"), Password = Env("AMA_TEST_PGPASSWORD", "postgres");
    public readonly string Name = "ama_test_" + Guid.NewGuid().ToString("N");
    NpgsqlConnection _connection;

    public SchemaDatabase() : this(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "ama-pg.sql"))) { }

    /// <summary>A database holding only what the DDL makes.</summary>
    internal SchemaDatabase(string ddl)
    {
        Run("postgres", "CREATE DATABASE " + Name);
        if (ddl.Length > 0) Run(Name, ddl);
    }

    public string ConnectionString => ConnectionStringOf(Name);

    static string ConnectionStringOf(string database) =>
        $"Host={Host};Port={Port};Username={User};Password={Password};Database={database};Pooling=false";

    /// <summary>A new open connection to the test database.</summary>
    public NpgsqlConnection Open()
    {
        var conn = new NpgsqlConnection(ConnectionString);
        conn.Open();
        return conn;
    }

    /// <summary>One open connection, kept until the end, on which Execute and Scalar run.</summary>
    public NpgsqlConnection Connection => _connection ?? (_connection = Open());

    /// <summary>INSERT INTO table (names) VALUES (@names) with the given values.</summary>
    public void Insert(string table, params (string Column, object Value)[] values)
    {
        using (var conn = Open())
        using (var cmd = conn.CreateCommand())
        {
            var names = string.Join(", ", Array.ConvertAll(values, v => v.Column));
            var prms = string.Join(", ", Array.ConvertAll(values, v => "@" + v.Column));
            cmd.CommandText = $"INSERT INTO {table} ({names}) VALUES ({prms})";
            foreach (var v in values) cmd.Parameters.AddWithValue(v.Column, v.Value ?? DBNull.Value);
            cmd.ExecuteNonQuery();
        }
    }

    NpgsqlCommand Command(string sql, object[] values)
    {
        var cmd = new NpgsqlCommand(sql, Connection);
        for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("p" + i, values[i] ?? DBNull.Value);
        return cmd;
    }

    /// <summary>Runs a statement with @p0, @p1 … bound to the values.</summary>
    public int Execute(string sql, params object[] values)
    {
        using (var cmd = Command(sql, values)) return cmd.ExecuteNonQuery();
    }

    /// <summary>The first value the query returns, null for NULL.</summary>
    public object Scalar(string sql, params object[] values)
    {
        using (var cmd = Command(sql, values))
        {
            var result = cmd.ExecuteScalar();
            return result is DBNull ? null : result;
        }
    }

    /// <summary>A debtor and its procedure of the given type (ProcedureList id) for a manager.</summary>
    public Guid Procedure(Guid managerId, string debtorName, int procedureType, bool closed = false, DateTime? start = null)
    {
        var debtor = Guid.NewGuid();
        var manproc = Guid.NewGuid();
        Insert("Deptor", ("deptor_id", debtor), ("name", debtorName), ("inn", "7700000000"));
        Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", debtor), ("manager_id", managerId),
            ("procedure_id", new Guid(procedureType, 0, 0, new byte[8])), ("closed", closed),
            ("procedure_start", start ?? new DateTime(2024, 3, 1)), ("procedure_finish", (start ?? new DateTime(2024, 3, 1)).AddMonths(6)),
            ("verdict_id", "А40-" + procedureType + "/2024"));
        return manproc;
    }

    /// <summary>The user's settings.config, under a temporary APPDATA, pointing the program at the test database.</summary>
    public void WriteSettings()
    {
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Name, "EvvoTo", "AMA"));
        Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
        File.WriteAllText(Path.Combine(folder.FullName, "settings.config"),
            $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><DBTYPE>PG</DBTYPE><DBSERVER>{Host}</DBSERVER><DBPORT>{Port}</DBPORT>" +
            $"<DBNAME>{Name}</DBNAME><DBUSER>{User}</DBUSER><DBPASSWORD>{Password}</DBPASSWORD><SSL>False</SSL></Settings>");
    }

    static void Run(string database, string sql)
    {
        using (var conn = new NpgsqlConnection(ConnectionStringOf(database)))
        {
            conn.Open();
            using (var cmd = new NpgsqlCommand(sql, conn)) cmd.ExecuteNonQuery();
        }
    }

    public void Dispose()
    {
        _connection?.Dispose();
        NpgsqlConnection.ClearAllPools();
        Run("postgres", "DROP DATABASE IF EXISTS " + Name + " WITH (FORCE)");
    }
}
