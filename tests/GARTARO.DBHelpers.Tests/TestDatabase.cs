using System;
using System.IO;
using Npgsql;

/// <summary>
/// A fresh PostgreSQL database per test class on the server named by AMA_TEST_PG*, and the user's
/// settings.config (under a temporary APPDATA) pointing the program at it.
/// </summary>
public sealed class TestDatabase : IDisposable
{
    static string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
    public readonly string Host = Env("AMA_TEST_PGHOST", "localhost"), Port = Env("AMA_TEST_PGPORT", "5432"),
        User = Env("AMA_TEST_PGUSER", "postgres"), Password = Env("AMA_TEST_PGPASSWORD", "postgres");
    public readonly string Name = "lowerlibs_" + Guid.NewGuid().ToString("N");

    public TestDatabase()
    {
        Exec(ServerConnectionString("postgres"), "CREATE DATABASE " + Name);
        var appData = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Name)).FullName;
        Environment.SetEnvironmentVariable("APPDATA", appData);
        Directory.CreateDirectory(Path.Combine(appData, "EvvoTo", "AMA"));
        File.WriteAllText(Path.Combine(appData, "EvvoTo", "AMA", "settings.config"),
            $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><DBTYPE>PG</DBTYPE><DBSERVER>{Host}</DBSERVER><DBPORT>{Port}</DBPORT>" +
            $"<DBNAME>{Name}</DBNAME><DBUSER>{User}</DBUSER><DBPASSWORD>{Password}</DBPASSWORD><SSL>False</SSL></Settings>");
    }

    public string ServerConnectionString(string database) =>
        $"Host={Host};Port={Port};Username={User};Password={Password};Database={database};Pooling=false";

    public void Exec(string sql) => Exec(ServerConnectionString(Name), sql);

    static void Exec(string connectionString, string sql)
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
        Exec(ServerConnectionString("postgres"), "DROP DATABASE IF EXISTS " + Name + " WITH (FORCE)");
    }
}
