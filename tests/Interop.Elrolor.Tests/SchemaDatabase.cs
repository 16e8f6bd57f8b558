using System;
using System.IO;
using Npgsql;

/// <summary>
/// A fresh PostgreSQL database made from the program's schema (OBVEVO.Data/src/Schema/ama-pg.sql) on the
/// server named by AMA_TEST_PG*; dropped at the end. Rows are added with parameterised INSERTs.
/// </summary>
public sealed class SchemaDatabase : IDisposable
{
    static string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
    readonly string _server = $"Host={Env("AMA_TEST_PGHOST", "localhost")};Port={Env("AMA_TEST_PGPORT", "5432")};" +
        $"Username={Env("AMA_TEST_PGUSER", "postgres")};Password={Env("AMA_TEST_PGPASSWORD", "postgres")};Pooling=false;Database=";
    readonly string _name = "elrolor_" + Guid.NewGuid().ToString("N");

    public SchemaDatabase()
    {
        Run(_server + "postgres", "CREATE DATABASE " + _name);
        Run(_server + _name, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "ama-pg.sql")));
    }

    /// <summary>An open connection to the test database.</summary>
    public NpgsqlConnection Open()
    {
        var conn = new NpgsqlConnection(_server + _name);
        conn.Open();
        return conn;
    }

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

    static void Run(string connectionString, string sql)
    {
        using (var conn = new NpgsqlConnection(connectionString))
        {
            conn.Open();
            using (var cmd = new NpgsqlCommand(sql, conn)) cmd.ExecuteNonQuery();
        }
    }

    public void Dispose() => Run(_server + "postgres", "DROP DATABASE IF EXISTS " + _name + " WITH (FORCE)");
}
