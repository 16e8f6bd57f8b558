using System;
using Npgsql;

namespace valvinia.Tests
{
    /// <summary>A fresh PostgreSQL database per test class (AMA_TEST_PG* env vars), dropped at the end.</summary>
    public sealed class PgDatabase : IDisposable
    {
        static string Env(string name, string dflt) => Environment.GetEnvironmentVariable(name) ?? dflt;

        readonly string m_server;
        public readonly string Name = "valvinia_test_" + Guid.NewGuid().ToString("N").Substring(0, 12);
        public string ConnectionString => m_server + ";Database=" + Name;

        public PgDatabase()
        {
            m_server = $"Host={Env("AMA_TEST_PGHOST", "localhost")};Port={Env("AMA_TEST_PGPORT", "5432")};Username={Env("AMA_TEST_PGUSER", "postgres")};Password={Env("AMA_TEST_PGPASSWORD", "postgres")}";
            Execute(m_server + ";Database=postgres", "create database " + Name);
        }

        public static void Execute(string connection_string, string sql)
        {
            using (var c = new NpgsqlConnection(connection_string))
            {
                c.Open();
                using (var cmd = new NpgsqlCommand(sql, c)) cmd.ExecuteNonQuery();
            }
        }

        public void Dispose()
        {
            NpgsqlConnection.ClearAllPools();
            Execute(m_server + ";Database=postgres", "drop database if exists " + Name + " with (force)");
        }
    }
}
