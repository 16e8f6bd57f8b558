using System;
using System.Globalization;
using System.Reflection;
using System.Threading;
using OBVEVO.Common.CS.Sys;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical;
using Xunit;

/// <summary>
/// The citizen's bankruptcy petition imported into the program (the petition window's "import" runs Import on its
/// own thread): the debtor's profile is written to the current debtor and the petition's cash becomes an item of the
/// estate, when the petition's INN is the debtor's.
/// </summary>
public class PetitionImportTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _debtorId = Guid.NewGuid();

    public PetitionImportTests()
    {
        _db.Insert("Deptor", ("deptor_id", _debtorId), ("fullname", "Иванов Иван Иванович"), ("inn", "770100000101"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", _debtorId),
            ("procedure_id", new Guid("00000002-0000-0000-0000-000000000000")));
        DB.g_Connection = _db.Open();
        // The program runs in the Russian culture (the petition's sums have a decimal comma there).
        CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("ru-RU");
    }

    const string Petition = "{\"Info\":{\"version\":\"1.1\"},\"Main\":{\"Profile\":{\"inn\":\"{0}\",\"snils\":\"112-233-445 95\"," +
        "\"place_birth\":\"г. Тула\"}},\"Inventory\":{\"Data\":{\"Cash\":{\"Fund\":[{\"name\":\"Наличные рубли\",\"cost_sum\":\"1500.50\"," +
        "\"location_type\":\"0\",\"address\":{\"text\":\"г. Тула, ул. Ленина, 1\"},\"description\":\"\"}]}}}}";

    Import Run(string inn, string petition = Petition)
    {
        var import = new Import();
        import.RunImport(petition.Replace("{0}", inn), _manProcId);
        ((Thread)typeof(ThreadProc).GetField("CurrentThread", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(import)).Join();
        return import;
    }

    [Fact]
    public void PetitionOfTheDebtorFillsItsProfileAndEstate()
    {
        var import = Run("770100000101");

        Assert.Null(import.ImportException);
        Assert.True(import.IsSuccessful);
        Assert.Equal(State.EndProcess, import.ProcArgs.State);
        var debtor = DeptorBO.GetById(_debtorId).Deptor[0];
        Assert.Equal("112-233-445 95", debtor.snils);
        Assert.Equal("г. Тула", debtor.place_birth);
        var cash = Assert.Single(ItemListBO.GetListForKMAndIG(_manProcId).ItemList);
        Assert.Equal("Наличные рубли", cash.name);
        Assert.Equal(1500.50, cash.item_sum);
        Assert.Equal((short)EquityItemLists.Cash, cash.type6);
        Assert.Contains("г. Тула, ул. Ленина, 1", cash.comment);
    }

    [Fact]
    public void PetitionSumsKeepTheirFractionInACultureWithADecimalDot()
    {
        CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("en-US");
        Run("770100000101");

        Assert.Equal(1500.50, Assert.Single(ItemListBO.GetListForKMAndIG(_manProcId).ItemList).item_sum);
    }

    [Fact]
    public void PetitionShareWithNoLegalFormIsImported()
    {
        var import = Run("770100000101", "{\"Info\":{\"version\":\"1.1\"},\"Main\":{\"Profile\":{\"inn\":\"{0}\"}},\"Inventory\":{\"Data\":" +
            "{\"Shares\":[{\"name\":\"Ромашка\",\"address\":{\"text\":\"г. Тула, ул. Ленина, 1\"}}]}}}");

        Assert.Null(import.ImportException);
        Assert.StartsWith("Доля в", Assert.Single(ItemListBO.GetListForKMAndIG(_manProcId).ItemList).name);
    }

    [Fact]
    public void PetitionOfAnotherInnChangesNothing()
    {
        var import = Run("500100000202");

        Assert.Null(import.TargetManProc);
        Assert.Equal(State.ErrorProcess, import.ProcArgs.State);
        Assert.True(DeptorBO.GetById(_debtorId).Deptor[0].IssnilsNull());
    }

    public void Dispose()
    {
        CultureInfo.DefaultThreadCurrentCulture = null;
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
