using Interop.Mimelio.MimelioClient;
using Interop.Mimelio.MimelioClient.Model;
using VendorServices;
using Xunit;

namespace Interop.Mimelio.Tests
{
    /// <summary>
    /// The envelope address: the program sends the recipient's address to the analytics server's
    /// address suggestion (here the local stand-in) and writes it on the envelope street first.
    /// </summary>
    public class AddressSuggestTests
    {
        [Fact]
        public void Envelope_address_puts_the_street_part_before_the_city_and_region()
        {
            using (var server = new Server())
            {
                var request = new MimelioAddressRequest(server.BaseUrl, "licence-id");
                var address = request.RequestAddressModel("630099, Новосибирская обл, г Новосибирск, ул Ленина, д. 12, корп. 2, кв. 7");

                Assert.Equal("630099", address.PostIndex);
                Assert.Equal("ул Ленина, д. 12, корп. 2, кв. 7, г Новосибирск, Новосибирская обл", request.GetInverseAddressForEnvelope(address));
                Assert.Contains(server.Requests, r => r.StartsWith("GET /address/suggest?search=") && r.Contains("token=licence-id"));
            }
        }

        [Theory]
        [InlineData("5", "5", "ул Ленина, д 5, кв 5")]
        [InlineData("5", "15", "ул Ленина, д 5, корп 2, кв 15")]
        public void Envelope_street_part_holds_the_house_and_flat_once_when_their_numbers_repeat(string house, string flat, string expected)
        {
            var address = new MimelioAddress
            {
                PostIndex = "630099", City = "г Новосибирск", Street = "ул Ленина", House = house, Block = flat == house ? "" : "2", Flat = flat,
                FullAddress = "630099, г Новосибирск, " + expected,
            };
            Assert.Equal(expected, address.GetAAddress());
        }

        [Fact]
        public void Unreachable_service_gives_an_empty_address()
        {
            string url;
            using (var server = new Server()) url = server.BaseUrl;
            var address = new MimelioAddressRequest(url, "licence-id").RequestAddressModel("г Москва, ул Арбат, д 10");
            Assert.Equal("", address.City);
            Assert.Equal("", address.GetAAddress());
        }
    }
}
