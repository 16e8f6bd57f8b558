using System;
using System.IO;
using System.Linq;
using Npgsql;
using SELRERA.BLL;
using Xunit;

public class DuplicateSearchTests
{
    private class PgConnection : ConnectionInfoModel
    {
        public override string DbPath { get; set; }
        public override string DbServer { get; set; }
        public override string DbPort { get; set; }
        public override string DbUser { get; set; }
        public override string DbName { get; set; }
        public override string DbPassword { get; set; }
        public override bool Ssl { get; set; }
    }

    private static string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;

    [Fact]
    public void ContactsAreFoundByNameWordsAndByInn()
    {
        var info = new PgConnection
        {
            DbServer = Env("AMA_TEST_PGHOST", "localhost"),
            DbPort = Env("AMA_TEST_PGPORT", "5432"),
            DbUser = Env("AMA_TEST_PGUSER", "postgres"),
            DbPassword = Env("AMA_TEST_PGPASSWORD", "postgres"),
            DbName = "selrera_" + Guid.NewGuid().ToString("N")
        };
        var admin = $"Host={info.DbServer};Port={info.DbPort};Username={info.DbUser};Password={info.DbPassword};Database=postgres;Pooling=false";
        using (var c = new NpgsqlConnection(admin)) { c.Open(); new NpgsqlCommand($"CREATE DATABASE {info.DbName}", c).ExecuteNonQuery(); }
        try
        {
            using (var c = new NpgsqlConnection(admin.Replace("Database=postgres", "Database=" + info.DbName)))
            {
                c.Open();
                new NpgsqlCommand(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "ama-pg.sql")), c).ExecuteNonQuery();
                void Contact(string last, string first, string inn, Guid type)
                {
                    var cmd = new NpgsqlCommand("INSERT INTO Contact (contact_id, lastname, firstname, inn, type_id) VALUES (@id, @l, @f, @i, @t)", c);
                    cmd.Parameters.AddWithValue("id", Guid.NewGuid());
                    cmd.Parameters.AddWithValue("l", last);
                    cmd.Parameters.AddWithValue("f", first);
                    cmd.Parameters.AddWithValue("i", inn);
                    cmd.Parameters.AddWithValue("t", type);
                    cmd.ExecuteNonQuery();
                }
                var person = Guid.Parse("00000001-0000-0000-0000-000000000000");
                Contact("Иванов", "Пётр", "500100732259", person);
                Contact("Иванов", "Павел", "500100732260", person);
                Contact("Петров", "Иван", "7707083893", Guid.Parse("00000002-0000-0000-0000-000000000000"));
            }

            using (var service = new DbServiceManager(info, SELRERA.DB.DbTypes.PostgreSql))
            {
                var byName = service.FindContactsByTerm("Иванов").ToList();
                Assert.Equal(2, byName.Count);
                Assert.All(byName, c => Assert.True(c.IsIndividual));
                Assert.All(byName, c => Assert.False(string.IsNullOrEmpty(c.TypeName)));

                var byWords = service.FindContactsByTerm("Иванов Пав").ToList();
                Assert.Equal("Павел", Assert.Single(byWords).FirstName);

                var byInn = service.FindContactsByTerm("7707083893").ToList();
                Assert.Equal("Петров", Assert.Single(byInn).LastName);
                Assert.Empty(service.FindContactsByTerm("770708"));
            }
        }
        finally
        {
            NpgsqlConnection.ClearAllPools();
            using (var c = new NpgsqlConnection(admin)) { c.Open(); new NpgsqlCommand($"DROP DATABASE IF EXISTS {info.DbName} WITH (FORCE)", c).ExecuteNonQuery(); }
        }
    }
}
