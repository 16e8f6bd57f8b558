using System;
using System.IO;
using Npgsql;

/// <summary>
/// A fresh PostgreSQL database made from the program's schema (ama-pg.sql) on the server named by
/// AMA_TEST_PG*, and the user's settings.config (under a temporary APPDATA) pointing the program at
/// it; dropped at the end. Rows are added with parameterised INSERTs.
/// </summary>
public sealed class GartaroDatabase : IDisposable
{
    static string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
    static readonly string Host = Env("AMA_TEST_PGHOST", "localhost"), Port = Env("AMA_TEST_PGPORT", "5432"),
        User = Env("AMA_TEST_PGUSER", "postgres"), Password = Env("AMA_TEST_PGPASSWORD", "postgres");
    public readonly string Name = "gartaroa_" + Guid.NewGuid().ToString("N");

    public GartaroDatabase()
    {
        Run(ConnectionString("postgres"), "CREATE DATABASE " + Name);
        Run(ConnectionString(Name), File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "ama-pg.sql")));
        var appData = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Name)).FullName;
        Environment.SetEnvironmentVariable("APPDATA", appData);
        Directory.CreateDirectory(Path.Combine(appData, "EvvoTo", "AMA"));
        File.WriteAllText(Path.Combine(appData, "EvvoTo", "AMA", "settings.config"),
            $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><DBTYPE>PG</DBTYPE><DBSERVER>{Host}</DBSERVER><DBPORT>{Port}</DBPORT>" +
            $"<DBNAME>{Name}</DBNAME><DBUSER>{User}</DBUSER><DBPASSWORD>{Password}</DBPASSWORD><SSL>False</SSL></Settings>");
    }

    public string ConnectionString(string database) =>
        $"Host={Host};Port={Port};Username={User};Password={Password};Database={database};Pooling=false";

    public NpgsqlConnection Open()
    {
        var conn = new NpgsqlConnection(ConnectionString(Name));
        conn.Open();
        return conn;
    }

    /// <summary>INSERT INTO table (names) VALUES (@names) with the given values.</summary>
    public void Insert(string table, params (string Column, object Value)[] values)
    {
        using (var conn = Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = $"INSERT INTO {table} ({string.Join(", ", Array.ConvertAll(values, v => v.Column))}) " +
                $"VALUES ({string.Join(", ", Array.ConvertAll(values, v => "@" + v.Column))})";
            foreach (var v in values) cmd.Parameters.AddWithValue(v.Column, v.Value ?? DBNull.Value);
            cmd.ExecuteNonQuery();
        }
    }

    public object Scalar(string sql, params (string Name, object Value)[] values)
    {
        using (var conn = Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = sql;
            foreach (var v in values) cmd.Parameters.AddWithValue(v.Name, v.Value);
            return cmd.ExecuteScalar();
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

    static void Run(string connectionString, string sql)
    {
        using (var conn = new NpgsqlConnection(connectionString))
        {
            conn.Open();
            using (var cmd = new NpgsqlCommand(sql, conn)) cmd.ExecuteNonQuery();
        }
    }

    public void Dispose()
    {
        NpgsqlConnection.ClearAllPools();
        Run(ConnectionString("postgres"), "DROP DATABASE IF EXISTS " + Name + " WITH (FORCE)");
    }
}
