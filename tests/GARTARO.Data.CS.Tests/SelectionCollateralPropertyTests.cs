using System;
using System.Linq;
using GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The pledged items chosen for a claim are saved as claim-item links and read back as the
/// entries already linked; a pledged apartment is described by its address.
/// </summary>
public class SelectionCollateralPropertyTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public SelectionCollateralPropertyTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void The_chosen_items_are_linked_to_the_claim_and_found_linked_again()
    {
        var rows = new ItemListDS().ItemList;
        var apartment = rows.NewItemListRow();
        apartment.item_id = Guid.NewGuid();
        apartment.name = "Квартира";
        apartment.is_personal = false;
        apartment.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Apartment);
        apartment.json = "{\"Address\":\"г. Тула, ул. Мира, 1\"}";
        var chosen = SelectionCollateralPropertyController.GetSelection(apartment);
        Assert.Equal("Квартира (по адресу г. Тула, ул. Мира, 1)", chosen.ItemInfo);
        chosen.IsSelected = true;
        var other = new SelectionInfo { ItemId = Guid.NewGuid() };

        Guid claim = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                SelectionCollateralPropertyController.SaveDataInDB(claim, true, new[] { chosen, other });

                var again = new[] { new SelectionInfo { ItemId = chosen.ItemId }, new SelectionInfo { ItemId = other.ItemId } };
                SelectionCollateralPropertyController.CheckAndSetSelectionInDBByClaimId(again, claim);
                Assert.Equal(new[] { true, false }, again.Select(s => s.InDB).ToArray());
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
