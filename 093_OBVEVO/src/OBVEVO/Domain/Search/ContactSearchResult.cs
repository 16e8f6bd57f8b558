/*
 * Describes a contact found by search, together with its bank details, as Newtonsoft.Json-bound
 * models. ContactSearchResult holds names, identifiers, addresses, phone and passport fields. Its
 * bank_req value passes through BankRequisitesConverter into one of two BankRequisites subclasses:
 * BankStructured, with a nested Bank and an account, or BankNonStructured, with free text. Each
 * subclass fixes the read-only IsStructured flag and writes it under is_structured, so the
 * serialized form records which shape it has.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.Search
{
    public class ContactSearchResult
    {
        /// <summary>
        /// Id is a nullable Guid, so a missing or null "id" leaves it null, and a value that is not
        /// a Guid string cannot bind.
        /// </summary>
        Guid? _id = null;
        [JsonProperty("id")]
        public Guid? Id { get { return _id; } set { _id = value; } }

        string _shortname = null;
        [JsonProperty("shortname")]
        public string ShortName { get { return _shortname; } set { _shortname = value; } }

        string _shortTitle = null;
        [JsonProperty("stitle")]
        public string ShortTitle { get { return _shortTitle; } set { _shortTitle = value; } }

        string _title = null;
        [JsonProperty("title")]
        public string Title { get { return _title; } set { _title = value; } }

        string _lastname = null;
        [JsonProperty("lastname")]
        public string LastName { get { return _lastname; } set { _lastname = value; } }

        string _firstname = null;
        [JsonProperty("firstname")]
        public string FirstName { get { return _firstname; } set { _firstname = value; } }

        string _middlename = null;
        [JsonProperty("middlename")]
        public string MiddleName { get { return _middlename; } set { _middlename = value; } }

        string _fio = null;
        /// <summary>
        /// The key "fio" binds to the property Director, so the JSON name and the C# name differ;
        /// search for the key when tracing this data.
        /// </summary>
        [JsonProperty("fio")]
        public string Director { get { return _fio; } set { _fio = value; } }

        string _inn = null;
        [JsonProperty("inn")]
        public string INN { get { return _inn; } set { _inn = value; } }

        string _ogrn = null;
        [JsonProperty("ogrn")]
        public string OGRN { get { return _ogrn; } set { _ogrn = value; } }

        string _city = null;
        [JsonProperty("city")]
        public string City { get { return _city; } set { _city = value; } }

        string _region = null;
        [JsonProperty("region")]
        public string Region { get { return _region; } set { _region = value; } }

        string _addressF = null;
        [JsonProperty("addressf")]
        public string AddressF { get { return _addressF; } set { _addressF = value; } }

        /// <summary>
        /// Inside OBVEVO.Domain.Search, the bare name Address resolves to the namespace
        /// OBVEVO.Domain.Address, so the type has to be written Address.Address. The key
        /// "factAddress", not the property name, controls binding.
        /// </summary>
        Address.Address _factAddress = null;
        [JsonProperty("factAddress")]
        public Address.Address FactAdress { get { return _factAddress; } set { _factAddress = value; } }

        string _address = null;
        /// <summary>
        /// The first letter of this property name is Cyrillic, not Latin, so references to it must
        /// use the same character.
        /// </summary>
        [JsonProperty("address")]
        public string СorrespondenceAddress { get { return _address; } set { _address = value; } }

        Address.Address _postAddress = null;
        [JsonProperty("postAddress")]
        public Address.Address PostAddress { get { return _postAddress; } set { _postAddress = value; } }

        BankRequisites _bank = null;
        /// <summary>
        /// BankRequisites is abstract, so Newtonsoft.Json cannot create it by itself; this
        /// converter attribute is what turns the bank_req value into a concrete subclass.
        /// </summary>
        [JsonProperty("bank_req")]
        [JsonConverter(typeof(BankRequisitesConverter))]
        public BankRequisites Bank { get { return _bank; } set { _bank = value; } }

        string _phone = null;
        [JsonProperty("phone")]
        public string Phone { get { return _phone; } set { _phone = value; } }

        string _passporttype = null;
        [JsonProperty("passportType")]
        public string PassportType { get { return _passporttype; } set { _passporttype = value; } }

        string _passportserial = null;
        [JsonProperty("passportSeries")]
        public string PassportSeries { get { return _passportserial; } set { _passportserial = value; } }

        string _passportnumber = null;
        [JsonProperty("passportNumber")]
        public string PassportNumber { get { return _passportnumber; } set { _passportnumber = value; } }

        string _passportgiven = null;
        [JsonProperty("passportGiven")]
        public string PassportGiven { get { return _passportgiven; } set { _passportgiven = value; } }

        string _contactType = null;
        [JsonProperty("contactType")]
        public string ContactType { get { return _contactType; } set { _contactType = value; } }
    }

    /// <summary>
    /// Base type for the two shapes of bank details; each subclass returns a constant IsStructured,
    /// so callers can test that flag to tell the two apart.
    /// </summary>
    public abstract class BankRequisites
    {
        public abstract bool IsStructured { get; }
    }

    public class BankStructured : BankRequisites
    {
        /// <summary>
        /// The property is get-only, so it is written during serialization; an incoming
        /// is_structured value has no setter to go to, and the flag stays true.
        /// </summary>
        [JsonProperty("is_structured")]
        public override bool IsStructured { get { return true; } }

        Bank _bank = null;
        [JsonProperty("bank")]
        public Bank Bank { get { return _bank; } set { _bank = value; } }

        string _schet = null;
        [JsonProperty("schet")]
        public string Account { get { return _schet; } set { _schet = value; } }
    }


    public class BankNonStructured : BankRequisites
    {
        /// <summary>
        /// Like BankStructured, this has no setter, so the value stays false whatever is_structured
        /// holds in the input.
        /// </summary>
        [JsonProperty("is_structured")]
        public override bool IsStructured { get { return false; } }

        string _text = null;
        [JsonProperty("text")]
        public string Text { get { return _text; } set { _text = value; } }
    }

    /// <summary>
    /// Nested bank block inside BankStructured; its keys bik and korrschet lack the bank_ prefix
    /// that BankSearchResult uses.
    /// </summary>
    public class Bank
    {
        string _name = null;
        [JsonProperty("name")]
        public string Name { get { return _name; } set { _name = value; } }

        string _branchName = null;
        [JsonProperty("branch_name")]
        public string BranchName { get { return _branchName; } set { _branchName = value; } }

        string _bik = null;
        [JsonProperty("bik")]
        public string BIK { get { return _bik; } set { _bik = value; } }

        string _korrschet = null;
        [JsonProperty("korrschet")]
        public string CorrespondentAccount { get { return _korrschet; } set { _korrschet = value; } }
    }
}
