/*
 * Holds one debtor's data in a single flat object with organisation-style fields (names, Inn,
 * Ogrn, address, leader name parts and type) alongside person-style fields (name parts, Snils,
 * sex, birth data, Passport, Ogrnip) and the flags IsPhysical, Deceased and Deregistred. Passport
 * is a small class of five text fields that all default to empty.
 */
using OBVEVO.Domain.Address;
using System;

namespace OBVEVO.Domain.Debtor
{
    public class CourtDebtorInfo
    {
        public Guid Id { get; set; }
        public string FullName { get; set; }
        public string ShortName { get; set; }
        public string Inn { get; set; }
        public string Ogrn { get; set; }
        /// <summary>
        /// Written as Address.Address so that the type inside the imported namespace is meant, not
        /// the namespace itself. The constructor leaves it null.
        /// </summary>
        public Address.Address Address { get; set; }
        public string LeaderLastName { get; set; }
        public string LeaderFirstName { get; set; }
        public string LeaderMiddleName { get; set; }
        public string LeaderFullName { get; set; }
        public DebtorLeaderType LeaderType { get; set; }
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
        public string Snils { get; set; }
        public bool Sex { get; set; }
        public string DateBirth { get; set; }
        public string PlaceBirth { get; set; }
        public Passport Passport { get; set; }
        public string Ogrnip { get; set; }
        public bool IsPhysical { get; set; }
        public bool Deceased { get; set; }
        public bool Deregistred { get; set; }

        /// <summary>
        /// Only Passport and PlaceBirth get defaults here. Address and the other strings stay null
        /// until they are set.
        /// </summary>
        public CourtDebtorInfo()
        {
            Passport = new Passport();
            PlaceBirth = string.Empty; 
        }
    }

    /// <summary>
    /// Every field defaults to empty text, so a new CourtDebtorInfo exposes a passport with five
    /// empty strings rather than nulls.
    /// </summary>
    public class Passport
    {
        public string Id { get; set; } = string.Empty;

        public string Series { get; set; } = string.Empty;

        public string Issued { get; set; } = string.Empty;

        public string Code { get; set; } = string.Empty;

        public string Date { get; set; } = string.Empty;
    }
}
