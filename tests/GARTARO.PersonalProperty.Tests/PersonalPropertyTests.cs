using System;
using System.Linq;
using GARTARO.PersonalProperty.Core;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using Xunit;

public class PersonalPropertyTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    public PersonalPropertyTests(SchemaDatabase db) => _db = db;

    [Fact]
    public void Living_wage_payments_are_numbered_items_excluded_from_the_estate()
    {
        var manproc = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var controller = new PersonalPropertyController(conn);
            var first = controller.CreateLivingWageExcludedObject(manproc, "15000,50", null);
            var second = controller.CreateLivingWageExcludedObject(manproc, "12000", "Выплата за март");

            Assert.Equal(1, first.ItemNumber);
            Assert.Equal(2, second.ItemNumber);
            var excluded = controller.GetExcludeLivingWageList(manproc);
            Assert.Equal(new[] { first.ItemId, second.ItemId }, excluded.Select(i => i.ItemId).OrderBy(i => i == second.ItemId));
            Assert.All(excluded, i => Assert.True(i.IsExcluded));
            Assert.Equal(2, controller.GetPersonalPropertyList(manproc).Count);
            Assert.Empty(controller.GetPersonalPropertyList(Guid.NewGuid()));
        }
    }

    [Fact]
    public void A_new_item_gets_the_next_number_and_a_cut_name_and_its_mortgagee_marks_it_pledged()
    {
        var manproc = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var controller = new PersonalPropertyController(conn);
            controller.CreateLivingWageExcludedObject(manproc, "100", null);
            var car = new MovableItem { ReportString = "Автомобиль ВАЗ-2107, 1999 г.в." };
            car.MortgageeItem.Name = "ПАО Банк";
            var json = JsonConvert.SerializeObject(new PersonalPropertyItem
            {
                GroupId = PersonalPropertyGroupsHelper.MOVABLE_GROUP,
                Name = new string('А', 300),
                ReportString = car.ReportString,
                InventoryReport = car.ReportString,
                ItemInfo = JsonConvert.SerializeObject(car)
            });
            var item = controller.AddNewItem(manproc, json);

            Assert.Equal(2, item.ItemNumber);
            var stored = controller.GetPersonalPropertyList(manproc).Single(i => i.ItemId == item.ItemId);
            Assert.Equal(255, stored.Name.Length);
            Assert.Equal(PersonalPropertyGroupsHelper.MOVABLE_GROUP, stored.GroupId);
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT item_deposit FROM ItemList WHERE item_id = @id";
                cmd.Parameters.Add(new Npgsql.NpgsqlParameter("id", item.ItemId));
                Assert.True((bool)cmd.ExecuteScalar());
            }
        }
    }

    [Fact]
    public void An_item_pledged_for_a_claim_keeps_the_claim_when_it_is_read_and_saved_again()
    {
        var manproc = Guid.NewGuid();
        var claim = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var controller = new PersonalPropertyController(conn);
            var item = controller.AddNewItem(manproc, JsonConvert.SerializeObject(new PersonalPropertyItem
            {
                GroupId = PersonalPropertyGroupsHelper.MOVABLE_GROUP,
                Name = "Автомобиль ВАЗ-2107",
                ReportString = "Автомобиль ВАЗ-2107",
                InventoryReport = "Автомобиль ВАЗ-2107",
                ItemInfo = JsonConvert.SerializeObject(new MovableItem()),
                ClaimId = claim
            }));

            var stored = controller.GetPersonalPropertyList(manproc).Single(i => i.ItemId == item.ItemId);
            stored.Name = "Автомобиль ВАЗ-2107, 1999 г.в.";
            controller.UpdatePersonalPropertyItem(stored);

            Assert.Equal(claim, controller.GetPersonalPropertyList(manproc).Single(i => i.ItemId == item.ItemId).ClaimId);
        }
    }
}
