using System;
using System.Linq;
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

    [Fact]
    public void ContactsAreFoundByNameWordsAndByInn()
    {
        using (var db = new SchemaDatabase())
        {
            var person = Guid.Parse("00000001-0000-0000-0000-000000000000");
            void Contact(string last, string first, string inn, Guid type) =>
                db.Insert("Contact", ("contact_id", Guid.NewGuid()), ("lastname", last), ("firstname", first), ("inn", inn), ("type_id", type));
            Contact("Иванов", "Пётр", "500100732259", person);
            Contact("Иванов", "Павел", "500100732260", person);
            Contact("Петров", "Иван", "7707083893", Guid.Parse("00000002-0000-0000-0000-000000000000"));

            var info = new PgConnection { DbServer = SchemaDatabase.Host, DbPort = SchemaDatabase.Port, DbUser = SchemaDatabase.User, DbPassword = SchemaDatabase.Password, DbName = db.Name };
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
    }
}
