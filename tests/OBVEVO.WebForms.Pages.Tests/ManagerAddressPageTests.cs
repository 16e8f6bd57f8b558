using System.IO;
using System.Windows.Forms;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>
/// The address dialog (address.index.html) over ManagerAddressForm as the manager card opens it for the correspondence
/// address (FormManagerProps.EditCorrespondenceAddress): what is typed comes back with the full address the page composes,
/// which the card saves as c_address.
/// </summary>
public class ManagerAddressPageTests
{
    [Fact]
    public void The_dialog_hands_the_card_the_full_address_the_page_composes()
    {
        using (var form = new ManagerAddressForm(string.Empty, ""))
        using (var page = new PageScript(PathHelper.AddressIndex.Replace('\\', Path.DirectorySeparatorChar), form))
        {
            page.Fill("индекс", "170100");
            page.Fill("город", "г. Тверь");
            page.Fill("улица", "ул. Советская");
            page.Fill("дом", "1");
            page.Press("ОК");

            Assert.Equal(DialogResult.OK, form.DialogResult);
            Assert.Equal("170100, г. Тверь, ул. Советская, 1", form.AddressModel.полныйАдрес);
        }
    }
}
