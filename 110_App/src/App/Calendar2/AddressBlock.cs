/*
 * Plain holder of a postal address plus its contact details; nothing is validated.
 */
namespace App.Calendar2
{
    public class AddressBlock
    {
        public string Street;

        public string City;

        public string Region;

        public string PostCode;

        public string Country;

        public ContactDetails Contacts;
    }
}
