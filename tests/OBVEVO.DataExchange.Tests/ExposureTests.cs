using System;
using System.Collections.Generic;
using System.IO;
using gartaro.datamart;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using Xunit;

/// <summary>
/// The data-mart exposure of a procedure's estate (026 ProcedureExposureSource, which the transfer hands to the
/// data-mart client): the items offered for bidding are read from the database and described for the mart.
/// </summary>
public class ExposureTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _debtorId = Guid.NewGuid();
    readonly Guid _flatId = Guid.NewGuid();
    readonly string _folder = Path.Combine(Path.GetTempPath(), "u026-" + Guid.NewGuid().ToString("N"));

    public ExposureTests()
    {
        _db.Insert("Deptor", ("deptor_id", _debtorId), ("fullname", "Иванов Иван Иванович"), ("inn", "770100000101"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", _debtorId),
            ("procedure_id", new Guid("00000002-0000-0000-0000-000000000000")));
        // A flat of the real-estate group in Moscow (region 77), shown to everyone, and one shown to nobody.
        Item(_flatId, 1, "Квартира", true);
        Item(Guid.NewGuid(), 2, "Гараж", false);
        DB.g_Connection = _db.Open();
    }

    void Item(Guid id, int number, string name, bool toAll)
    {
        _db.Insert("ItemList", ("item_id", id), ("manproc_id", _manProcId), ("group_id", DBCommon.GetGuid(DBCommon.SystemItemGroups.RealEstate)),
            ("item_number", number), ("name", name), ("comment", "Общая площадь 40 кв. м"), ("region_code", "77"),
            ("category_id", (int)GARTARO.Domain.BiddingItemCategories.Immovable), ("bidding_stage_id", (int)GARTARO.Domain.BiddingItemStages.Inventory),
            ("fedresurs_class_json", "[{\"code\":\"0101014\",\"name\":\"Квартиры\"}]"), ("recepient_all", toAll), ("recepient_pro", false),
            ("json", "{\"Address\":\"г. Москва, ул. Тверская, д. 1\"}"));
    }

    [Fact]
    public void ExposureListsTheItemsShownOnTheMartWithTheirRegionsOkato()
    {
        var info = new DataTransferProcedureInfo { ManProcID = _manProcId, CaseNo = "А40-1/2024", DebtorFolder = _folder };
        info.DebtorInfo.INN = "770100000101";
        var source = (IИсточник_имущества_в_LORDATEC_для_экспозиции2)Activator.CreateInstance(
            typeof(DataTransferProcedureInfo).Assembly.GetType("Exposure.ProcedureExposureSource"), info);
        var procedure = (Процедура_над_должником)source.GetType().GetProperty("Procedure").GetValue(source);

        var digests = new List<ОбъектКМ_для_экспозиции_digest>();
        var reader = source.Читать_все_объекты_КМ(procedure);
        while (reader.MoveNext()) digests.Add(reader.Current);

        var digest = Assert.Single(digests);
        Assert.Equal(_flatId.ToString(), digest.ID_Object);
        var flat = source.Получить_объект_КМ(procedure, digest.ID_Object);
        Assert.Equal("45", flat.ОКАТО);
        Assert.Equal("Недвижимость", flat.Категория);
        Assert.Equal("Инвентаризация", flat.Стадия);
        Assert.Equal("г. Москва, ул. Тверская, д. 1", flat.Адрес);
        Assert.Equal(flat.md5(), digest.md5);
    }

    public void Dispose()
    {
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
