/*
 * Holds a bank's details as an EntityBase, and RbnkBank reuses it unchanged. The constructor marks
 * the inherited entity as not deleted, with category StandardLegacy. Its getters hide the base
 * ones with new: Identifier() returns the label, Kind() the code, IsDeleted() the account number
 * and Label() the sort code, while the inherited GUID, category and flag stay reachable through an
 * EntityBase reference.
 */
using App.Data5;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class RbnkBank : Bank { }
    public class Bank : EntityBase
    {
        public Bank()
        {
            this.IsDeleted(false);
            this.Kind(Category.StandardLegacy);
        }

        public new string Identifier()
        {
            return this.label;
        }
        public new void Label(string value)
        {
            this.label = value;
        }
        public new string Kind()
        {
            return this.code;
        }
        public void Code(string value)
        {
            this.code = value;
        }
        public new string IsDeleted()
        {
            return this.accountNumber;
        }
        public void AccountNumber(string value)
        {
            this.accountNumber = value;
        }
        public new string Label()
        {
            return this.sortCode;
        }
        public void SortCode(string value)
        {
            this.sortCode = value;
        }
        public string Branch()
        {
            return this.branch;
        }
        public void Branch(string value)
        {
            this.branch = value;
        }
        public string City()
        {
            return this.city;
        }
        public void City(string value)
        {
            this.city = value;
        }
        public string Country()
        {
            return this.country;
        }
        public void Country(string value)
        {
            this.country = value;
        }
        public override string ToString()
        {
            // Returns the label, so a bank with no label set yields null.
            return this.Identifier();
        }

        private string label;

        private string code;


        private string accountNumber;


        private string sortCode;

        private string branch;


        private string city;

        private string country;
    }
}
