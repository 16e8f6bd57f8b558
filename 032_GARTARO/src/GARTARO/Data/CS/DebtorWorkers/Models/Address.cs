/*
 * Holds a postal address whose setters each raise PropertyChanged, so bound controls refresh on
 * every assignment, even when the value is unchanged. Equality and hashing use only the four text
 * parts (post index, region, city and street), and RegionId takes no part in them.
 */
using System;
using System.Runtime.CompilerServices;
using System.ComponentModel;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class Address : INotifyPropertyChanged
    {
        private string _postIndex;
        private string _region;
        private string _city;
        private string _street;
        private int? _regionId;

        public string PostIndex
        {
            get { return _postIndex; }
            set
            {
                _postIndex = value;
                OnPropertyChanged("PostIndex");
            }
        }

        public string Region
        {
            get { return _region; }
            set
            {
                _region = value;
                OnPropertyChanged("Region");
            }
        }

        public string City
        {
            get { return _city; }
            set
            {
                _city = value;
                OnPropertyChanged("City");
            }
        }

        public string Street
        {
            get { return _street; }
            set
            {
                _street = value;
                OnPropertyChanged("Street");
            }
        }

        public int? RegionId
        {
            get { return _regionId; }
            set
            {
                _regionId = value;
                OnPropertyChanged("RegionId");
            }
        }

        /// <summary>
        /// True only when all four text parts are null or empty. RegionId is ignored, so an address
        /// with only RegionId set still counts as empty.
        /// </summary>
        public bool IsEmptyModel => string.IsNullOrEmpty(_postIndex) && string.IsNullOrEmpty(_region) &&
                                    string.IsNullOrEmpty(_city) && string.IsNullOrEmpty(_street);

        /// <summary>
        /// Returns true for the same reference first, then for any Address whose four text parts
        /// match through IsEqualProps; null or any other type gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (base.Equals(obj))
                return true;

            if (!(obj is Address adr))
                return false;

            return IsEqualProps(adr);
        }

        /// <summary>
        /// XOR of the four parts' hashes, with null counting as 0, over the same fields Equals
        /// compares. Equal texts in two fields cancel out: Region and City both "A" add nothing.
        /// The properties are mutable, so an address must not change while it sits in a hash-based
        /// collection.
        /// </summary>
        public override int GetHashCode()
        {
            return (_postIndex?.GetHashCode() ?? 0) ^
                   (_region?.GetHashCode() ?? 0) ^
                   (_city?.GetHashCode() ?? 0) ^
                   (_street?.GetHashCode() ?? 0);
        }

        /// <summary>
        /// Uses string ==, so the comparison is ordinal and case-sensitive, and null equals only
        /// null, not an empty string.
        /// </summary>
        private bool IsEqualProps(Address address)
        {
            if (address.PostIndex != PostIndex)
                return false;
            if (address.City != City)
                return false;
            if (address.Region != Region)
                return false;
            if (address.Street != Street)
                return false;

            return true;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
