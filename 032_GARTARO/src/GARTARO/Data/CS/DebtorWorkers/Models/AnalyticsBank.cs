/*
 * Adapts an analytics ContactLite into a Bank, copying id, inn, title and ogrn onto MimelioId,
 * INN, Name and OGRN.
 */
using OBVEVO.Analytics.Serialization;
using OBVEVO.Data;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{   
    public class AnalyticsBank : Bank
    {
        public string MimelioId { get; set; }
        public bool ExtraIsLoaded = false;

        public AnalyticsBank(ContactLite contact)
        {
            // Region is set only when the contact has one that the region dictionary knows;
            // otherwise this constructor leaves it unset.
            if (contact.region != null && RegionAddressDictionary.AllAddressRegionDictionary.ContainsKey(contact.region))
                this.Region = RegionAddressDictionary.AllAddressRegionDictionary[contact.region];
            this.MimelioId = contact.id;
            this.INN = contact.inn;
            this.Name = contact.title;
            this.OGRN = contact.ogrn;
        }

    }
}
