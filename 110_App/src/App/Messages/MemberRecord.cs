/*
 * Describes one member: name parts, birth data, document code, registered and postal addresses,
 * tax and registration numbers, contact fields, comments and an active flag, plus a display name.
 */
using App.Resources;
using System;

namespace App.Messages
{
    public class MemberRecord
    {
        /// <summary>
        /// Both address fields start populated, and the properties below keep them from ever being
        /// returned as null.
        /// </summary>
        private AddressFields _registeredAddress = new AddressFields();
        private AddressFields _postalAddress = new AddressFields();

        public Guid? Id { get; set; }

        public string FirstName { get; set; }

        public string MiddleName { get; set; }

        public string LastName { get; set; }

        public DateTime? BirthDate { get; set; }

        public string BirthPlace { get; set; }

        public string DocumentCode { get; set; }

        /// <summary>
        /// The getter recreates the address if the field is null, and the setter replaces a null
        /// value with a new empty AddressFields, so callers can read lines without null checks.
        /// </summary>
        public AddressFields RegisteredAddress
        {
            get
            {
                if (_registeredAddress == null)
                {
                    _registeredAddress = new AddressFields();
                }
                return _registeredAddress;
            }
            set
            {
                _registeredAddress = value ?? new AddressFields();
            }
        }

        /// <summary>
        /// Same null-guarding as RegisteredAddress: reading always yields an AddressFields
        /// instance.
        /// </summary>
        public AddressFields PostalAddress
        {
            get
            {
                if (_postalAddress == null)
                {
                    _postalAddress = new AddressFields();
                }
                return _postalAddress;
            }
            set
            {
                _postalAddress = value ?? new AddressFields();
            }
        }

        public string TaxNumber { get; set; }

        public string RegistrationNumber { get; set; }

        public string Email { get; set; }

        public DateTime? RegistrationDate { get; set; }

        public string Phone { get; set; }

        public string Fax { get; set; }

        public string Comment { get; set; }

        public string Representative { get; set; }

        public string Notes { get; set; }

        public bool IsActive { get; set; }

        /// <summary>
        /// When IsActive, the result is FirstName, MiddleName and LastName formatted with
        /// StringTable.CachedString710 and trimmed. Otherwise it is only FirstName, which may be
        /// null.
        /// </summary>
        public string GetDisplayText
        {
            get
            {
                if (IsActive)
                {
                    return string.Format(StringTable.CachedString710(), FirstName, MiddleName, LastName).Trim();
                }
                return FirstName;
            }
        }
    }
}
