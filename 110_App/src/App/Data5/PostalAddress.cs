/*
 * Holds a postal address whose every setter raises PropertyChanged so bound views can refresh, and
 * defines value equality over four of its text fields. Equals, GetHashCode and IsEmpty all ignore
 * the house number, so two addresses that differ only in house number count as equal.
 */
using App.Resources;
using System;
using System.ComponentModel;

namespace App.Data5
{
    public class PostalAddress : INotifyPropertyChanged
    {
        public PostalAddress()
        {
        }

        public string Line1()
        {
            return this.line1;
        }
        public void Line1(string value)
        {
            this.line1 = value;
            this.OnPropertyChanged(StringTable.bmj());
        }
        public string Line2()
        {
            return this.line2;
        }
        public void Line2(string value)
        {
            this.line2 = value;
            this.OnPropertyChanged(StringTable.BeX());
        }
        public string City()
        {
            return this.city;
        }
        public void City(string value)
        {
            this.city = value;
            this.OnPropertyChanged(StringTable.BvD());
        }
        public string PostCode()
        {
            return this.postCode;
        }
        public void PostCode(string value)
        {
            this.postCode = value;
            this.OnPropertyChanged(StringTable.cBH());
        }
        public int? HouseNumber()
        {
            return this.houseNumber;
        }
        public void HouseNumber(int? value)
        {
            this.houseNumber = value;
            this.OnPropertyChanged(StringTable.cBh());
        }
        public bool IsEmpty()
        {
            // Null and empty strings both count as blank but whitespace does not; an address with
            // only a house number set is still empty.
            return string.IsNullOrEmpty(this.line1) && string.IsNullOrEmpty(this.line2) && string.IsNullOrEmpty(this.city) && string.IsNullOrEmpty(this.postCode);
        }
        public override bool Equals(object obj)
        {
            // object.Equals here is reference equality, a quick path for the same instance.
            if (base.Equals(obj))
            {
                return true;
            }
            PostalAddress address = obj as PostalAddress;
            if (address == null)
            {
                return false;
            }
            return this.FieldsEqual(address);
        }
        public override int GetHashCode()
        {
            // Nulls hash as empty strings so unset fields don't throw; since the hash follows
            // mutable fields, an address must not be changed while it is a dictionary key or in a
            // hash set.
            return (this.line1 ?? string.Empty).GetHashCode() ^ (this.line2 ?? string.Empty).GetHashCode() ^ (this.city ?? string.Empty).GetHashCode() ^ (this.postCode ?? string.Empty).GetHashCode();
        }
        private bool FieldsEqual(PostalAddress other)
        {
            // Uses string ==, which is ordinal and case-sensitive, and treats null and empty as
            // different even though they hash alike.
            return other.Line1() == this.Line1() && other.City() == this.City() && other.Line2() == this.Line2() && other.PostCode() == this.PostCode();
        }

        private string line1;

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName = "")
        {
            // Invoking the event with no subscribers would throw NullReferenceException, so it is
            // checked first.
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        private string line2;

        private string city;

        private string postCode;

        private int? houseNumber;
    }
}
