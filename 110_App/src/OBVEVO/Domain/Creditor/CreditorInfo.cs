/*
 * Holds a creditor's descriptive data as plain string properties: postal address parts, name and
 * address, the contact person's name parts, two phone numbers, the OGRN and INN codes and the
 * director, with no logic.
 */
namespace OBVEVO.Domain.Creditor
{
    public class CreditorInfo
    {

        public string PostIndex { get; set; }
        public string PostRegion { get; set; }
        public string PostCity { get; set; }
        public string PostAddress { get; set; }
        public string Name { get; set; }
        public string Address { get; set; }
        public string ContactFirstName { get; set; }
        public string ContactLastName { get; set; }
        public string ContactMiddleName { get; set; }
        public string Phone { get; set; }
        public string CelPhone { get; set; }
        public string OGRN { get; set; }
        public string INN { get; set; }
        public string Director { get; set; }
    }
}
