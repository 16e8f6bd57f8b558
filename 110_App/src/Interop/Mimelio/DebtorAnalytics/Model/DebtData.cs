/*
 * One debt entry in a request: the counterparty, the start amount, the remaining amount and the
 * creation date, all kept as strings, so no numeric or date formatting happens here.
 */
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
    [DataContract]
    public class DebtData
    {
        [DataMember(Name = "дебитор")]
        public Debitor Debitor { get; set; }

        [DataMember(Name = "начальнаяСуммаЗадолженности")]
        public string StartAmount { get; set; }

        [DataMember(Name = "остатокСуммыЗадолженности")]
        public string RestAmount { get; set; }

        //Дата возникновения задолженности
        [DataMember(Name = "датаВозникновенияЗадолженности")]
        public string DateOfCreation { get; set; }
    }
}
