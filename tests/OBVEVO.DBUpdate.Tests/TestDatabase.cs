using System;
using Npgsql;

/// <summary>
/// A fresh PostgreSQL database on the server named by AMA_TEST_PG* (defaults localhost:5432,
/// postgres/postgres), holding the tables a test makes for its step; dropped at the end.
/// </summary>
public sealed class TestDatabase : IDisposable
{
    static string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
    readonly string _server = $"Host={Env("AMA_TEST_PGHOST", "localhost")};Port={Env("AMA_TEST_PGPORT", "5432")};" +
        $"Username={Env("AMA_TEST_PGUSER", "postgres")};Password={Env("AMA_TEST_PGPASSWORD", "postgres")};Pooling=false;Database=";
    readonly string _name = "dbupdate_" + Guid.NewGuid().ToString("N");

    public NpgsqlConnection Connection { get; }

    public TestDatabase(string ddl)
    {
        Run(_server + "postgres", "CREATE DATABASE " + _name);
        Connection = new NpgsqlConnection(_server + _name);
        Connection.Open();
        Execute(ddl);
    }

    /// <summary>Runs a statement with @p0, @p1 … bound to the values.</summary>
    public int Execute(string sql, params object[] values)
    {
        using (var cmd = new NpgsqlCommand(sql, Connection))
        {
            for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("p" + i, values[i] ?? DBNull.Value);
            return cmd.ExecuteNonQuery();
        }
    }

    public object Scalar(string sql, params object[] values)
    {
        using (var cmd = new NpgsqlCommand(sql, Connection))
        {
            for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("p" + i, values[i] ?? DBNull.Value);
            var result = cmd.ExecuteScalar();
            return result is DBNull ? null : result;
        }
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
        Connection.Dispose();
        Run(_server + "postgres", "DROP DATABASE IF EXISTS " + _name + " WITH (FORCE)");
    }
}
