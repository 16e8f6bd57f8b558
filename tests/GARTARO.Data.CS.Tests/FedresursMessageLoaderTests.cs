using System;
using GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages;
using Xunit;

/// <summary>
/// The EFRSB message loader reads the debtors' codes and the manager's INN from the database before it asks the service.
/// </summary>
public class FedresursMessageLoaderTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public FedresursMessageLoaderTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void The_debtors_are_read_and_an_unreachable_service_is_reported_as_a_failed_load()
    {
        Guid debtor = Guid.NewGuid(), manager = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"), ("inn", "7707083893"), ("ogrn", "1027700132195"), ("snils", ""));
        _db.Insert("Manager", ("manager_id", manager), ("inn", "770700000001"));

        using (var conn = _db.Open())
        {
            var loader = new FedresursMessageLoader(conn);
            int debtors = -1; bool debtorLoadFailed = false, loadFailed = false;
            loader.StartLoadMessagesByDebtors += n => debtors = n;
            loader.FailedDebtorDataLoad += e => debtorLoadFailed = true;
            loader.FailedLoadMessages += e => loadFailed = true;

            Assert.Equal(0, loader.LoadMessages(new[] { debtor }, manager, "token"));
            Assert.False(debtorLoadFailed);
            Assert.Equal(1, debtors);
            Assert.True(loadFailed);
        }
    }
}
