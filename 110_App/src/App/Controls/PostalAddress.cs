/*
 * Plain address record with street, city and postcode, each starting as string.Empty, so a new
 * instance returns no null until null is assigned.
 */
using App.Binding;

namespace App.Controls
{
    public class PostalAddress : IAddressBook
    {
        string street = string.Empty;
        string city = string.Empty;
        string postcode = string.Empty;

        public string Street
        {
            get { return street; }
            set { street = value; }
        }

        public string City
        {
            get { return city; }
            set { city = value; }
        }

        public string Postcode
        {
            get { return postcode; }
            set { postcode = value; }
        }
    }
}
