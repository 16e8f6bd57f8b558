using System;
using System.Linq;
using GARTARO.Data.CS.AuctionRETP.DAO;
using Xunit;

/// <summary>
/// Debtors already in the database under the tax number of a debtor coming from the trading platform,
/// and what the manager may do with each.
/// </summary>
public class AuctionDebtorDuplicateTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public AuctionDebtorDuplicateTests(SchemaDatabase db) { _db = db; }

    Guid Debtor(string name, string inn, Guid? manager)
    {
        var debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", name), ("inn", inn));
        if (manager != null)
            _db.Insert("ManagerProcedure", ("manproc_id", Guid.NewGuid()), ("manager_id", manager.Value), ("deptor_id", debtor));
        return debtor;
    }

    [Fact]
    public void Only_the_managers_own_debtor_is_editable_and_only_one_without_a_procedure_deletable()
    {
        Guid me = Guid.NewGuid(), other = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", me), ("lastname", "Иванов"), ("firstname", "Пётр"), ("middlename", "Сергеевич"));
        _db.Insert("Manager", ("manager_id", other), ("lastname", "Петров"), ("firstname", "Иван"), ("middlename", ""));
        var mine = Debtor("ООО Ромашка", "7701000001", me);
        var free = Debtor("ООО Ромашка-2", "7701000001", null);
        var theirs = Debtor("ООО Ромашка-3", "7701000001", other);
        Debtor("ООО Лютик", "7701000009", me);

        using (var conn = _db.Open())
        {
            var found = new AuctionDebtorDuplicateDAO(conn).GetGetDebtorsDuplicatesByManager("7701000001", me).ToDictionary(d => d.DebtorId);

            Assert.Equal(new[] { free, mine, theirs }.OrderBy(g => g), found.Keys.OrderBy(g => g));
            Assert.True(found[mine].DebtorPropsEditable);
            Assert.False(found[mine].DebtorDeletable);
            Assert.Equal("Иванов П.С.", found[mine].ManagerName);
            Assert.True(found[free].DebtorDeletable);
            Assert.False(found[free].DebtorPropsEditable);
            Assert.False(found[theirs].DebtorPropsEditable);
            Assert.False(found[theirs].DebtorDeletable);
            Assert.Equal("Петров И..", found[theirs].ManagerName);
        }
    }
}
