using System.Net;
using GARTARO.PersonalProperty.Core.PersonalPropertyDocTables;
using OBVEVO.Domain.PersonalProperty;
using Xunit;

public class InventoryTablesTests
{
    [Fact]
    public void A_shared_car_shows_the_citizens_share_in_the_inventory()
    {
        var car = new PersonalPropertyItem { ItemInfo = "{\"type\":\"0\",\"vid\":\"Долевая\",\"ownership\":\"1/2\"}" };

        Assert.Contains("Долевая. Доля гражданина: 1/2", WebUtility.HtmlDecode(InventoryMovableTableGeneration.GenerateTable(new[] { car })));
    }
}
