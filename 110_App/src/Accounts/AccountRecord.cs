/*
 * Holds account details in a mutable record of strings, a Guid and a long flag value, and fills it
 * from two sources through extension methods. The row mapper copies only some columns, so Email,
 * Address, City and Notes stay null on its result. The profile mapper assigns every string field
 * and replaces each null with an empty string, but never assigns Id.
 */
using Dialogs;
using App.Bridge;

namespace Accounts
{
    /// <summary>
    /// Plain property bag with no validation; any property can be null unless a mapper sets it.
    /// </summary>
    public class AccountRecord
    {
        private System.Guid id;
        private string name;
        private string email;
        private string phone;
        private string address;
        private string city;
        private string region;
        private string postalCode;
        private string country;
        private string language;
        private string notes;
        private long flags;

        public System.Guid Id
        {
            get { return id; }
            set { id = value; }
        }

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public string Email
        {
            get { return email; }
            set { email = value; }
        }

        public string Phone
        {
            get { return phone; }
            set { phone = value; }
        }

        public string Address
        {
            get { return address; }
            set { address = value; }
        }

        public string City
        {
            get { return city; }
            set { city = value; }
        }

        public string Region
        {
            get { return region; }
            set { region = value; }
        }

        public string PostalCode
        {
            get { return postalCode; }
            set { postalCode = value; }
        }

        public string Country
        {
            get { return country; }
            set { country = value; }
        }

        public string Language
        {
            get { return language; }
            set { language = value; }
        }

        public string Notes
        {
            get { return notes; }
            set { notes = value; }
        }

        public long Flags
        {
            get { return flags; }
            set { flags = value; }
        }
    }


    /// <summary>
    /// Each extension method builds a new AccountRecord rather than updating an existing one.
    /// </summary>
    public static class RecordMappers
    {
        public static AccountRecord ToAccountRecord(this AccountRow row)
        {
            AccountRecord record = new AccountRecord();

            record.Id = row.Id;
            record.Name = row.Name;
            record.Phone = row.Phone;
            record.Region = row.Region;
            record.PostalCode = row.PostalCode;
            record.Country = row.Country;
            record.Language = row.Language;
            // The null check runs before Flags is read: a null column becomes 0, and otherwise the
            // stored value is copied, so 5 stays 5.
            record.Flags = row.IsFlagsNull() ? 0L : row.Flags;

            return record;
        }

        public static AccountRecord ToAccountRecord(this UserProfile profile)
        {
            AccountRecord record = new AccountRecord();

            record.Email = profile.TitleAlternate ?? string.Empty;
            // Name falls back in order: Title, then TitleAlternate, then empty; with Title null
            // and TitleAlternate "X", Name becomes "X".
            record.Name = profile.Title ?? profile.TitleAlternate ?? string.Empty;
            // Each line below pairs fields exactly as written rather than by matching names, and a
            // null source yields an empty string.
            record.Phone = profile.City ?? string.Empty;
            record.Address = profile.CityAlternate ?? string.Empty;
            record.City = profile.Region ?? string.Empty;
            record.Region = profile.Country ?? string.Empty;
            record.PostalCode = profile.CountryAlternate ?? string.Empty;
            record.Country = profile.PostCode ?? string.Empty;
            record.Language = profile.PostCodeAlternate ?? string.Empty;
            record.Notes = profile.SurnameAlternate ?? string.Empty;
            // Flags takes Age directly, with no null fallback, unlike the string fields.
            record.Flags = profile.Age;

            return record;
        }
    }
}
