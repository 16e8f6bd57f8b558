using System;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

// The tests of this assembly share OBVEVO.Data's one connection (DB.g_Connection), so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The manager's report shows the estate: what it includes and what it excludes, by book and by
/// market value, for each group, each kind of assets and in total; item by item in fixed sections,
/// or with the setting to sum the objects of one group into one line, by the groups of the estate.
/// </summary>
public class ManagerReportEstateTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();

    public ManagerReportEstateTests(SchemaDatabase db)
    {
        _db = db;
        Guid deptor = Guid.NewGuid(), buildings = DBCommon.GetGuid(DBCommon.SystemItemGroups.Buildings);
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manproc), ("deptor_id", deptor), ("manager_id", Guid.NewGuid()),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("ItemList", ("item_id", Guid.NewGuid()), ("manproc_id", _manproc), ("group_id", buildings), ("name", "Склад"),
            ("price_balance", 1000.0), ("price_permanent", 1000.0), ("price_estimation", 1500.0));
        _db.Insert("ItemList", ("item_id", Guid.NewGuid()), ("manproc_id", _manproc), ("group_id", buildings), ("name", "Гараж"),
            ("price_balance", 200.0), ("price_permanent", 200.0), ("price_estimation", 300.0), ("item_exclude", true));
    }

    [Theory]
    [InlineData(false, "Основные средства")]
    [InlineData(true, "Здания")]
    public void The_estate_section_totals_included_and_excluded_items_apart(bool groupObjects, string groupName)
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            OBVEVO.Common.Settings.Instance.AGroupObjectsKM = groupObjects;
            try
            {
                var procedure = ManagerProcedureBO.GetByManProcId(_manproc).ManagerProcedure[0];
                var estate = KMData.Collect(procedure);

                var group = Assert.Single(estate.Внеоборотные_активы.Группы_объектов, g => g.Наименование == groupName);
                foreach (var cost in new[] { group.Стоимость_в_группе_КМ, estate.Внеоборотные_активы.Стоимость_активов, estate.Итоговая_стоимость })
                {
                    Assert.Equal(1000.0, cost.Включается.Балансовая_стоимость);
                    Assert.Equal(1500.0, cost.Включается.Рыночная_стоимость);
                    Assert.Equal(200.0, cost.Исключается.Балансовая_стоимость);
                    Assert.Equal(300.0, cost.Исключается.Рыночная_стоимость);
                }
                Assert.Equal(0.0, estate.Оборотные_активы.Стоимость_активов.Включается.Балансовая_стоимость);
            }
            finally
            {
                OBVEVO.Common.Settings.Instance.AGroupObjectsKM = false;
                DB.g_Connection = null;
            }
        }
    }
}
