using System;
using GARTARO.Data.CS.RegulationContacts.BO;
using Npgsql;
using Xunit;

/// <summary>
/// A debtor's supervisory-authority contact is kept once per contact type: a second save of the same
/// type rewrites it (RegulationContactsBO over the RegulationContact table; nothing is sent on when
/// sending is not allowed).
/// </summary>
public class RegulationContactsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public RegulationContactsTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_second_contact_of_the_same_type_rewrites_the_first()
    {
        Guid debtorId = Guid.NewGuid(), managerId = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", managerId), ("lastname", "Петров"), ("firstname", "Пётр"), ("inn", "770000000001"));
        const string debtor = "{\"inn\":\"7700000002\"}";

        using (var conn = _db.Open())
        {
            var bo = new RegulationContactsBO(conn, "http://localhost:1", "token");
            bo.CreateRegulationContact("{\"type\":\"FNS\",\"title\":\"ИФНС № 1\",\"address\":\"Москва\",\"sendAllowed\":false}", debtor, debtorId, managerId);
            bo.CreateRegulationContact("{\"type\":\"FNS\",\"title\":\"ИФНС № 2\",\"inn\":\"7701000000\",\"sendAllowed\":false}", debtor, debtorId, managerId);
            bo.CreateRegulationContact("{\"type\":\"MVD\",\"title\":\"ОМВД\",\"sendAllowed\":false}", debtor, debtorId, managerId);

            using (var cmd = new NpgsqlCommand("SELECT short_name, address, inn FROM RegulationContact WHERE debtor_id = @d AND contact_type = 'FNS'", conn))
            {
                cmd.Parameters.AddWithValue("d", debtorId);
                using (var reader = cmd.ExecuteReader())
                {
                    Assert.True(reader.Read());
                    Assert.Equal("ИФНС № 2", reader["short_name"]);
                    Assert.Equal(DBNull.Value, reader["address"]);
                    Assert.Equal("7701000000", reader["inn"]);
                    Assert.False(reader.Read());
                }
            }
            using (var cmd = new NpgsqlCommand("SELECT count(*) FROM RegulationContact WHERE debtor_id = @d", conn))
            {
                cmd.Parameters.AddWithValue("d", debtorId);
                Assert.Equal(2L, cmd.ExecuteScalar());
            }
        }
    }
}
