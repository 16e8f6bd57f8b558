extern alias host;
using System.Dynamic;
using host::valvinia.retp.item_groups;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>The retp lot texts the host builds from the estate's item rows.</summary>
    public class RetpLotTextTests
    {
        [Fact]
        public void Lot_without_a_starting_price_is_described_by_its_name()
        {
            dynamic item = new ExpandoObject();
            item.is_personal = false;
            item.name = "НДС к возмещению";
            item.item_sum = null;
            item.item_sold = false;
            item.item_exclude = false;
            item.owned_by_mortgagee = false;
            item.is_write_off = false;

            Assert.Equal("НДС к возмещению", host::valvinia.retp.КМ_для_торгов.получить_текст_по_ид_группы(SystemItemGroups.NDS.GetGuid(), item));
        }
    }
}
