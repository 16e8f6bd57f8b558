using System.IO;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using OBVEVO.Domain.Address;
using OBVEVO.WebForms.AddressForm;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>
/// The address dialog as its page drives it: the page reads the address and options, the user's edit comes back
/// through SetContent, and the caller reads the address with its text rebuilt.
/// </summary>
public class AddressFormTests
{
    [Fact]
    public void PageReadsTheAddressAndItsEditComesBackToTheCaller()
    {
        var address = new Address { PostIndex = "101000", City = "Москва", Street = "ул. Мясницкая", House = "1" };
        using (var form = new FormAddress(address, new AddressOptions { ShowCountrySection = true }))
        {
            var view = JObject.Parse(form.GetViewContent());
            Assert.Equal("Москва", (string)view["City"]);
            Assert.True((bool)JObject.Parse(form.GetAddressOptions())["showCountrySection"]);

            view["House"] = "7";
            view["AddressString"] = "stale";
            form.SetContent(view.ToString());

            Assert.Equal(DialogResult.OK, form.DialogResult);
            Assert.Equal("7", form.Address.House);
            Assert.Equal(form.Address.ToReadblestring(), form.Address.AddressString);
            Assert.Contains("Москва", form.Address.AddressString);
        }
    }
}
