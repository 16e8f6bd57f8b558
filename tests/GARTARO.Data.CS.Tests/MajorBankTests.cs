using System.Linq;
using GARTARO.Data.CS.MajorBank.BO;
using Xunit;

/// <summary>
/// The bank list that EVRONO's requests offer is read from the MajorBank table (the registry's list is
/// only fetched to refresh it, and its failure is logged).
/// </summary>
public class MajorBankTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MajorBankTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void The_request_bank_list_is_read_from_the_major_bank_table()
    {
        _db.Insert("MajorBank", ("major_bank_id", 7), ("fullname", "Публичное акционерное общество Банк"),
            ("shortname", "ПАО Банк"), ("inn", "7707083893"), ("ogrn", "1027700132195"), ("okpo", "00032537"),
            ("fio", "Иванов И. И."), ("address", "Москва"), ("address_full", "117312, Москва, ул. Вавилова, 19"),
            ("region", "Москва"), ("bik", "044525225"));

        using (var conn = _db.Open())
        {
            var bank = new MajorBankBO(conn).GetBankInfoForRequest().Single();

            Assert.Equal("7", bank.Id);
            Assert.Equal("Публичное акционерное общество Банк", bank.FullName);
            Assert.Equal("ПАО Банк", bank.ShortName);
            Assert.Equal("044525225", bank.BIK);
            Assert.Equal("7707083893", bank.INN);
            Assert.Equal("117312, Москва, ул. Вавилова, 19", bank.AddressFull);
            Assert.Equal("Москва", bank.Address);
        }
    }
}
