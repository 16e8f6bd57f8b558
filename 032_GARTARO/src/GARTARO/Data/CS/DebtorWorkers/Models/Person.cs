/*
 * An individual counterparty. The constructor sets Type to Person and IsPhysical to true, and the
 * object aggregates a passport, two addresses, communication data and bank details, all of which
 * stay null until assigned.
 */
using GARTARO.NameDeclension.Core;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class Person : Contact
    {
        public string INN { get; set; }
        public bool Sex { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
        public string LastName { get; set; }
        public Passport Passport { get; set; }
        public Address CurrentAddress { get; set; }
        public Address PostAddress { get; set; }
        public Communication Communication { get; set; }
        /// <summary>
        /// May hold either a StructedBankDetails or a NonStructedBankDetails; check IsStructed
        /// before casting.
        /// </summary>
        public BankDetails BankDetails { get; set; }

        public Person()
        {
            Type = ContactType.Person;
            IsPhysical = true;
        }
    }
}
