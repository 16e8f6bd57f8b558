/*
 * Plain address holder: AddressBlock's fields without the attached contact details.
 */
namespace App.Calendar2
{
    public class PostalAddress
    {
        public string Street;

        public string City;

        public string Region;

        public string PostCode;

        public string Country;
    }
}
