/*
 * Holds one contact's details as a plain mutable record of public auto-properties, with no logic,
 * validation or defaults, so callers must handle null strings themselves.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class ContactModel
    {
        /// <summary>
        /// ContactId and TypeId are value-type Guids, so an unset instance reads as Guid.Empty
        /// rather than null.
        /// </summary>
        public System.Guid ContactId { get; set; }
        public System.Guid TypeId { get; set; }
        public string Firstname { get; set; }
        public string Lastname { get; set; }
        public string Middlename { get; set; }
        /// <summary>
        /// Sex is a plain int, so any integer is accepted, and it is 0 when unset.
        /// </summary>
        public int Sex { get; set; }
        public string PostIndex { get; set; }
        public string Region1 { get; set; }
        public string City { get; set; }
        public string AAddress { get; set; }
        public string PhoneCode { get; set; }
        public string Phone { get; set; }
        public string Celphone { get; set; }
        public string Fax { get; set; }
        public string Description { get; set; }
        public string Inn { get; set; }
        public string Kpp { get; set; }
        public string BankName { get; set; }
        public string BankBik { get; set; }
        public string BankKorrschet { get; set; }
        public string BankSchet { get; set; }
        /// <summary>
        /// IsAccredited is a string rather than a bool, so its text format is set by whoever fills
        /// it; BankIsStructured works the same way.
        /// </summary>
        public string IsAccredited { get; set; }
        public string Ogrn { get; set; }
        public string Author { get; set; }
        public string BankBranchName { get; set; }
        public string BankLicschet { get; set; }
        public string BankIsStructured { get; set; }
        public string BankRequisites { get; set; }
        public string SyncId { get; set; }
        /// <summary>
        /// This group mirrors PostIndex, Region1, City and AAddress, which gives the contact a
        /// second, separately stored address.
        /// </summary>
        public string PostIndex2 { get; set; }
        public string Region2 { get; set; }
        public string City2 { get; set; }
        public string AAddress2 { get; set; }
        public string Email { get; set; }
        public string PassportId { get; set; }
        public string PassportSeries { get; set; }
        public string PassportNumber { get; set; }
        public string PassportGiven { get; set; }
        /// <summary>
        /// AccountContactId is a string while ContactId is a Guid, so comparing the two needs
        /// parsing or formatting.
        /// </summary>
        public string AccountContactId { get; set; }
        public string Director { get; set; }
    }
}
