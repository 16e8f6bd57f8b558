/*
 * Adds two strings to LinkRecord's email, phone and fax. GetAlias returns what SetContact stored,
 * and GetEntityName returns what SetAlias stored.
 */
using App.Binding;
using App.Controls;

namespace App.Calendar.Services
{
    public class ShippingInfo : LinkRecord, IRecipientContact, IContactDetails
    {
        string contact;
        string entityName;
        
        public string GetAlias()
        {
            return contact;
        }

        public void SetContact(string value)
        {
            contact = value;
        }

        public string GetEntityName()
        {
            return entityName;
        }

        public void SetAlias(string value)
        {
            entityName = value;
        }
    }
}
