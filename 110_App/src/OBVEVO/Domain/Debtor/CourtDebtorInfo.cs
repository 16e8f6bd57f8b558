using System;
using OBVEVO.Domain.Address;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Debtor court info
    /// </summary>
    public class CourtDebtorInfo
    {
        /// <summary>
        /// Current id
        /// </summary>
        public Guid Id { get; set; }
        /// <summary>
        /// Full name
        /// </summary>
        public string FullName { get; set; }

        /// <summary>
        /// Short name
        /// </summary>
        public string ShortName { get; set; }

        /// <summary>
        /// INN
        /// </summary>
        public string Inn { get; set; }

        /// <summary>
        /// OGRN
        /// </summary>
        public string Ogrn { get; set; }

        /// <summary>
        /// Debtor address
        /// </summary>
        public Address.Address Address { get; set; }

        /// <summary>
        /// Leader last name
        /// </summary>
        public string LeaderLastName { get; set; }

        /// <summary>
        /// Leader first name
        /// </summary>
        public string LeaderFirstName { get; set; }

        /// <summary>
        /// Leader middle name
        /// </summary>
        public string LeaderMiddleName { get; set; }

        /// <summary>
        /// Leader full name
        /// </summary>
        public string LeaderFullName { get; set; }
        /// <summary>
        /// Leader type
        /// </summary>
        public DebtorLeaderType LeaderType { get; set; }

        /// <summary>
        /// Last name
        /// </summary>
        public string LastName { get; set; }

        /// <summary>
        /// First name
        /// </summary>
        public string FirstName { get; set; }

        /// <summary>
        /// Middle name
        /// </summary>
        public string MiddleName { get; set; }

        /// <summary>
        /// SNILS
        /// </summary>
        public string Snils { get; set; }

        /// <summary>
        /// Sex. true - male, false - female
        /// </summary>
        public bool Sex { get; set; }

        /// <summary>
        /// Date birth in str format
        /// </summary>
        public string DateBirth { get; set; }

        /// <summary>
        /// Place birth
        /// </summary>
        public string PlaceBirth { get; set; }

        /// <summary>
        /// Passport class
        /// </summary>
        public Passport Passport { get; set; }

        /// <summary>
        /// OGRNIP
        /// </summary>
        public string Ogrnip { get; set; }

        /// <summary>
        /// Flag for physical processing
        /// </summary>
        public bool IsPhysical { get; set; }

        /// <summary>
        /// Flag for deceased debtor in physical
        /// </summary>
        public bool Deceased { get; set; }

        /// <summary>
        /// Flag for deregistred debtor in legal
        /// </summary>
        public bool Deregistred { get; set; }

        /// <summary>
        /// Default ctor
        /// </summary>
        public CourtDebtorInfo()
        {
            // Passport and PlaceBirth start non-null: Passport with all its strings empty, and
            // PlaceBirth as string.Empty. Address and the other strings stay null until set.
            this.Passport = new Passport();
            this.PlaceBirth = string.Empty;
        }
    }

    /// <summary>
    /// Passport class
    /// </summary>
    public class Passport
    {
        /// <summary>
        /// Passport id
        /// </summary>
        public string Id { get; set; } = string.Empty;
        /// <summary>
        /// Passport series
        /// </summary>
        public string Series { get; set; } = string.Empty;
        /// <summary>
        /// Issued
        /// </summary>
        public string Issued { get; set; } = string.Empty;
        /// <summary>
        /// Code subd.
        /// </summary>
        public string Code { get; set; } = string.Empty;

        /// <summary>
        /// Date issue
        /// </summary>
        public string Date { get; set; } = string.Empty;
    }
}
