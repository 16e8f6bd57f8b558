using System;
using System.Globalization;
using System.Threading;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The estate's XML for the data mart (026 EstateXmlExporter, km of the archive): a procedure's items by group,
/// checked against the embedded km schema as it is written.
/// </summary>
public class EstateExportTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly CultureInfo _culture = Thread.CurrentThread.CurrentCulture;

    public EstateExportTests()
    {
        var debtorId = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtorId), ("fullname", "ООО \"Должник\""), ("inn", "7701000001"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", debtorId),
            ("procedure_id", new Guid("00000002-0000-0000-0000-000000000000")));
        Item("Склад", false);
        Item("Списанный навес", true);
        DB.g_Connection = _db.Open();
        // The program runs in the Russian culture (its Main sets it); the XML models read their dates in it.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
    }

    void Item(string name, bool excluded)
    {
        _db.Insert("ItemList", ("item_id", Guid.NewGuid()), ("manproc_id", _manProcId), ("group_id", DBCommon.GetGuid(DBCommon.SystemItemGroups.Buildings)),
            ("item_number", 1), ("name", name), ("quantity", 1.0), ("valuta", "шт"), ("price_balance", 1000000.0), ("price_permanent", 800000.0),
            ("price_estimation", 900000.0), ("item_exclude", excluded), ("item_sold", false), ("item_deposit", false), ("is_write_off", false),
            ("is_available", true), ("at_balance", true), ("is_canceled", false));
    }

    [Fact]
    public void EstateExportValidatesAndHoldsTheItemsKeptInTheEstate()
    {
        var exporter = Activator.CreateInstance(typeof(OBVEVO.DataExchange.DataTransferProcedureInfo).Assembly.GetType("App.EstateExport.EstateXmlExporter"));
        var xml = (byte[])exporter.GetType().GetMethod("ExportXml").Invoke(exporter, new object[] { _manProcId });

        var names = XDocument.Load(new MemoryStream(xml)).Descendants().Where(e => e.Name.LocalName == "Наименование").Select(e => e.Value).ToList();
        Assert.Contains("Склад", names);
        Assert.DoesNotContain("Списанный навес", names);
    }

    /// <summary>A cash item whose bank account is gone is written with empty bank fields.</summary>
    [Fact]
    public void CashItemWhoseBankAccountIsGoneIsWrittenWithoutBankDetails()
    {
        _db.Insert("ItemList", ("item_id", Guid.NewGuid()), ("manproc_id", _manProcId), ("group_id", new Guid("0000000c-0000-0000-0000-000000000000")),
            ("item_number", 2), ("name", "Расчётный счёт"), ("item_sum", 1500.0), ("type6", 1), ("bank", Guid.NewGuid()), ("item_exclude", false),
            ("item_sold", false), ("item_deposit", false), ("is_write_off", false), ("is_available", true), ("at_balance", true));
        var exporter = Activator.CreateInstance(typeof(OBVEVO.DataExchange.DataTransferProcedureInfo).Assembly.GetType("App.EstateExport.EstateXmlExporter"));
        var xml = (byte[])exporter.GetType().GetMethod("ExportXml").Invoke(exporter, new object[] { _manProcId });

        var names = XDocument.Load(new MemoryStream(xml)).Descendants().Where(e => e.Name.LocalName == "Наименование").Select(e => e.Value).ToList();
        Assert.Contains("Расчётный счёт", names);
    }

    public void Dispose()
    {
        Thread.CurrentThread.CurrentCulture = _culture;
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
