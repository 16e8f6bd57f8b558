/*
 * Converts a bankruptcy petition XML file into the DataBankrot model that the web forms edit.
 * GetAndParseDataFromFile deserializes the file into a BankruptcyData tree. GetDataBankrotFromXML
 * then walks that tree: creditors and debtors become contacts plus monetary rows, the person data
 * becomes the main profile, and ConvertToInventory splits the property section into real estate,
 * vehicles, bank accounts, shares, other securities, and cash and valuables. One contacts list is
 * passed through the whole walk, and creditor, debtor and mortgagee contacts are added to it only
 * when no entry with the same id and type_contact exists. Most values are copied only when the
 * source string is non-empty or the number is above zero, so absent data leaves the target's
 * constructed value in place.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    using OBVEVO.Data;
    using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml;
    using System.Xml.Serialization;

    /// <summary>
    /// Holds no state besides the constant strings, so one instance can serve any number of
    /// conversions. Every Convert method fills objects handed in by its caller instead of returning
    /// new ones, which means the caller owns and must pre-create the targets.
    /// </summary>
    public class ConverterFromXMLModel
    {
        #region Style
        /// <summary>
        /// The ValuableProperty.Type values that ConvertToCash routes on. A C# string switch uses
        /// exact, case-sensitive equality, so a Type of "cash" or " Cash" matches none of these and
        /// that item is left out of the result.
        /// </summary>
        private const string CASH = "Cash";
        private const string JEWELRY = "Jewelry";
        private const string ART = "Art";
        private const string PROFESSIONALEQUIPMENT = "ProfessionalEquipment";
        private const string OTHER = "Other";
        #endregion

        /// <summary>
        /// Produces the BankruptcyData root from the file at xmlFileName and hands it back
        /// unchanged. The result is meant to be passed to GetDataBankrotFromXML. That method
        /// accepts a null, which is what the as cast yields if the deserialized object is not a
        /// BankruptcyData.
        /// </summary>
        public BankruptcyData GetAndParseDataFromFile(string xmlFileName, XmlDocument xmlText) // helps parse data from xml to bankruptcyData class
        {
            BankruptcyData bankruptcyData = new BankruptcyData(); // create a file instance

            #region xml settings
            var settings = new XmlReaderSettings();
            settings.ConformanceLevel = ConformanceLevel.Document;

            // These are the settings actually handed to XmlReader.Create, so changes to reading or
            // validation behaviour belong on this object.
            var readerSettings = new XmlReaderSettings();
            // Validation runs against an empty schema set, so only inline schemas take part;
            // schemaLocation hints are not resolved because no resolver is set.
            readerSettings.XmlResolver = null;
            // With ValidationType.Schema and no ValidationEventHandler attached, a schema
            // validation error raises an XmlSchemaValidationException while the serializer reads,
            // instead of being collected.
            readerSettings.ValidationType = ValidationType.Schema;
            // ProcessInlineSchema lets an xs:schema embedded in the document validate the rest of
            // that document. Without it, the empty schema set below gives the validator nothing to
            // check against.
            readerSettings.ValidationFlags |= System.Xml.Schema.XmlSchemaValidationFlags.ProcessInlineSchema;
            readerSettings.ValidationFlags |= System.Xml.Schema.XmlSchemaValidationFlags.ProcessSchemaLocation;
            // Warnings are only delivered through a ValidationEventHandler, and none is attached
            // here, so this flag has no visible effect as the code stands.
            readerSettings.ValidationFlags |= System.Xml.Schema.XmlSchemaValidationFlags.ReportValidationWarnings;
            readerSettings.Schemas = new System.Xml.Schema.XmlSchemaSet();
            // XML comments are dropped at the reader level, so the serializer never sees comment
            // nodes between elements.
            readerSettings.IgnoreComments = true;
            #endregion

            // The string is treated as a file path or URI and opened by the reader itself. The
            // using block closes the file even when Deserialize throws.
            using (XmlReader reader = XmlReader.Create(xmlFileName, readerSettings))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(BankruptcyData));
                // XmlSerializer reports malformed XML, validation failures and a root element that
                // does not match BankruptcyData's mapping as an InvalidOperationException, with
                // the original error as InnerException. None of these is caught here, so they
                // reach the caller.
                bankruptcyData = serializer.Deserialize(reader) as BankruptcyData; // try to find needed tags (Xml teg structure!) which are forming form and try to get data from them
            }

            return bankruptcyData; // return the filled root element of xmlFile
        }

        /// <summary>
        /// Builds a fresh DataBankrot in a fixed order: creditors, then the profile, then debtors,
        /// then property. The order matters because contacts are checked for duplicates on insert.
        /// Mortgagees found in the property section are compared against creditor and debtor
        /// contacts that are already present. A null argument returns the newly constructed,
        /// unfilled model.
        /// </summary>
        public DataBankrot GetDataBankrotFromXML(BankruptcyData bankruptcyData)
        {
            // The code below adds straight into bankrot.Contacts, Creditors.Data.Monetary,
            // Debtors.Data.Monetary and Inventory.Data, so it relies on DataBankrot's constructor
            // having created those objects and lists.
            DataBankrot bankrot = new DataBankrot(); // create base data bankrot class
            if (bankruptcyData != null) // if has data to process
            {
                #region Creditors Data

                // A missing Creditors element or an empty creditor list skips the whole section,
                // leaving the contact and monetary lists as constructed.
                if (bankruptcyData.Creditors != null && bankruptcyData.Creditors.CreditorList != null) // check of null
                {
                    foreach (var creditor in bankruptcyData.Creditors.CreditorList)
                    {
                        Contact contact = new Contact(); // create new contact object to fill it further
                        // ConvertToContact never sets type_contact, so creditor contacts keep
                        // whatever value the Contact constructor gives that field. That shared
                        // value is what the duplicate check below compares.
                        ConvertToContact(creditor, contact); // helps parse data from creditor to the contacts
                        // A contact is added only if none already has the same id and
                        // type_contact. Example: two creditor entries both with Id "5" give one
                        // contact, because their type_contact values are equal as constructed.
                        // Creditors whose Id is empty all keep the constructor's id and also
                        // collapse into the first one.
                        if (bankrot.Contacts.Where(x => x.id == contact.id && x.type_contact == contact.type_contact).ToList().Count == 0)
                        {
                            bankrot.Contacts.Add(contact); // adding current contact to bankrot, in order to make sure we haven't contact list before we add it for duplication cases
                        }

                        // A monetary row is added for every creditor, even one whose contact was
                        // dropped as a duplicate, so a repeated creditor Id yields two rows with
                        // the same creditor_id.
                        CreditorsMonetary monetary = new CreditorsMonetary();
                        monetary.creditor_id = creditor.Id;
                        // Zero or negative Debt leaves liabilities_debt at its initial value
                        // rather than writing "0". Fines below is handled the same way.
                        if (creditor.Debt > 0)
                        {
                            monetary.liabilities_debt = creditor.Debt.ToString();
                        }
                        if (creditor.Fines > 0)
                        {
                            monetary.fines = creditor.Fines.ToString();
                        }

                        bankrot.Creditors.Data.Monetary.Add(monetary);
                    }
                }
                #endregion

                #region Personal Data

                // Without a PersonData element, bankrot.Main.Profile keeps the profile built by
                // DataBankrot's constructor.
                if (bankruptcyData.PersonData != null)
                {
                    Profile profile = new Profile();

                    // The profile must be filled before it is attached because ConvertProfile
                    // writes into a nested registration_address that it expects to exist on a
                    // fresh Profile.
                    ConvertProfile(bankruptcyData.PersonData, profile); // helps parse data from personal data to main profile

                    bankrot.Main.Profile = profile; // fill the profile on main form
                }

                #endregion

                #region Debtors Information

                // Debtors are processed after creditors, so a debtor contact is compared against
                // all creditor contacts already in the list.
                if (bankruptcyData.Debtors != null && bankruptcyData.Debtors.DebtorList != null) // check of null
                {
                    foreach (var debtor in bankruptcyData.Debtors.DebtorList)
                    {
                        Contact contact = new Contact(); // create new contact object to fill it further
                        // Unlike creditors, debtor contacts get type_contact "debtor". A debtor
                        // and a creditor sharing an Id therefore both end up in the contacts list.
                        ConvertToContactForDebtor(debtor, contact); // helps parse data from debtor to the contacts
                        if (bankrot.Contacts.Where(x => x.id == contact.id && x.type_contact == contact.type_contact).ToList().Count == 0)
                        {
                            bankrot.Contacts.Add(contact); // adding current contact to bankrot, in order to make sure we haven't contact list before we add it for duplication cases
                        }

                        DebtorsMonetary monetary = new DebtorsMonetary();
                        monetary.debtor_id = debtor.Id;
                        // The same positive Total is written to both liabilities_total and
                        // liabilities_debt. Example: Total 15000 sets both fields to "15000". A
                        // Total of 0 or less leaves both unset.
                        if (debtor.Total > 0)
                        {
                            monetary.liabilities_total = debtor.Total.ToString();
                            monetary.liabilities_debt = debtor.Total.ToString();
                        }

                        bankrot.Debtors.Data.Monetary.Add(monetary);
                    }
                }
                #endregion

                #region Property Data
                // Property goes last so that mortgagees collected from it are checked against
                // every creditor and debtor contact already added.
                if (bankruptcyData.Property != null)
                {
                    // bankrot.Contacts is passed so that mortgage holders met while converting
                    // property items are appended to the same list.
                    ConvertToInventory(bankruptcyData.Property, bankrot.Contacts, bankrot.Inventory); // convert property to inventory form
                }
                #endregion
            }
            // The same instance is returned whether or not bankruptcyData was null; callers get no
            // signal that nothing was filled.
            return bankrot;
        }

        /// <summary>
        /// Copies the person data onto an existing Profile. Unlike the other converters, most
        /// values here are assigned without an emptiness check, so a null source string overwrites
        /// whatever the profile held.
        /// </summary>
        public void ConvertProfile(PersonData data, Profile profile)
        {
            // ToShortDateString formats with the current thread culture. A missing birth date
            // deserializes to DateTime.MinValue and is written as that date, not left blank.
            profile.date_birth = data.BirthDate.ToShortDateString(); // set form view
            profile.last_name = data.LastName; // set form view
            profile.first_name = data.FirstName; // set form view
            profile.middle_name = data.MiddleName; // set form view
            // PreviousNames is stored in last_fio as a single string without splitting.
            profile.last_fio = data.PreviousNames; // set form view
            // The address is written into the profile's existing registration_address object
            // rather than replacing it. A null RegistrationAddress leaves that object untouched.
            ConvertAddress(data.RegistrationAddress, profile.registration_address);

            // place_birth keeps its initial value unless the birth place has a non-empty
            // FullAddress. The structured parts of BirthPlace are not used.
            if(data.BirthPlace != null && !string.IsNullOrEmpty(data.BirthPlace.FullAddress))
            {
                profile.place_birth = data.BirthPlace.FullAddress; // set form view
            }

            profile.inn = data.INN; // set form view
            profile.snils = data.SNILS; // set form view
            // The identification type is always "passport"; no other document kind from the XML is
            // mapped.
            profile.identification_type = "passport"; // set form view
            // data.Passport is dereferenced without a check, so person data without a passport
            // element throws NullReferenceException here, after the earlier profile fields have
            // already been set.
            profile.identification_number = data.Passport.Number; // set form view
            profile.identification_serial = data.Passport.Series; // set form view
            profile.identification_issued = data.Passport.IssuedBy; // set form view
        }

        /// <summary>
        /// Merges an XML address into an existing Address part by part. A null source returns
        /// immediately. Each empty source part is skipped, so the target keeps its earlier value
        /// for that part. The target and its Country, City, Street and Region sub-objects must
        /// already exist.
        /// </summary>
        public void ConvertAddress(AddressType addressType, Address newAddress) // parse address from XML data
        {
            if (addressType == null)
            {
                return;
            }

            // Only the display text of Country is set, whereas City, Street and Region below also
            // receive the same string as their id.
            if (!string.IsNullOrEmpty(addressType.Country))
            {
                newAddress.Country.text = addressType.Country; // set from view
            }

            if (!string.IsNullOrEmpty(addressType.ApartmentNumber))
            {
                newAddress.FlatNumber = addressType.ApartmentNumber; // set from view
            }

            if (!string.IsNullOrEmpty(addressType.HouseNumber))
            {
                newAddress.HouseNumber = addressType.HouseNumber; // set from view
            }

            if (!string.IsNullOrEmpty(addressType.City))
            {
                // The XML carries only a name, so that name is used both as the lookup id and as
                // the display text. Example: City "Kazan" sets City.id and City.text to "Kazan".
                newAddress.City.id = newAddress.City.text = addressType.City; // set from view
            }

            if (!string.IsNullOrEmpty(addressType.Street))
            {
                newAddress.Street.id = newAddress.Street.text = addressType.Street; // set from view
            }

            if (!string.IsNullOrEmpty(addressType.Region))
            {
                newAddress.Region.id = newAddress.Region.text = addressType.Region; // set from view
            }

            // The free-form full address goes to the Address's own text, independent of the
            // structured parts filled above.
            if (!string.IsNullOrEmpty(addressType.FullAddress))
            {
                newAddress.text = addressType.FullAddress; // set from view
            }
        }

        #region Creditors Conversion

        /// <summary>
        /// Maps a creditor onto a fresh Contact. type_contact is left as constructed, which the
        /// duplicate checks in GetDataBankrotFromXML and ConvertToMortgagee depend on.
        /// </summary>
        public void ConvertToContact(Creditor creditor, Contact contact)
        {
            if (!string.IsNullOrEmpty(creditor.Name))
            {
                contact.name = creditor.Name; // set from view
            }

            if (!string.IsNullOrEmpty(creditor.Type))
            {
                // The type is lower-cased, so "Legal" and "LEGAL" both become "legal".
                // ConvertToMortgagee copies its type without this step.
                contact.type = creditor.Type.ToLower(); // set from view
            }

            if (!string.IsNullOrEmpty(creditor.Name))
            {
                contact.name = creditor.Name; // set from view
            }

            if (!string.IsNullOrEmpty(creditor.INN))
            {
                contact.inn = creditor.INN; // set from view
            }

            // With an empty Id the contact keeps the constructor's id, which makes all such
            // creditors look identical to the duplicate check.
            if (!string.IsNullOrEmpty(creditor.Id))
            {
                contact.id = creditor.Id; // set from view
            }

            // A new Address is always attached, even when creditor.Address is null, so
            // contact.address is never left as whatever the constructor set.
            Address address = new Address();
            ConvertAddress(creditor.Address, address); // try parse address
            contact.address = address; // fill form view contact

        }

        #endregion

        #region Debtors Conversion

        /// <summary>
        /// Same mapping as ConvertToContact, plus a fixed type_contact that separates debtor
        /// contacts from creditor and mortgagee contacts in the duplicate check.
        /// </summary>
        public void ConvertToContactForDebtor(Debtor debtor, Contact contact)
        {
            if (!string.IsNullOrEmpty(debtor.Name))
            {
                contact.name = debtor.Name; // set from view
            }

            if (!string.IsNullOrEmpty(debtor.Type))
            {
                // Lower-cased the same way as for creditors.
                contact.type = debtor.Type.ToLower(); // set from view
            }

            // This value is one half of the duplicate key, so changing it changes which debtors
            // are considered already present.
            contact.type_contact = "debtor"; // because if it's a debtor another type will not simply parse properlu

            if (!string.IsNullOrEmpty(debtor.Name))
            {
                contact.name = debtor.Name; // set from view
            }

            if (!string.IsNullOrEmpty(debtor.INN))
            {
                contact.inn = debtor.INN; // set from view
            }

            if (!string.IsNullOrEmpty(debtor.Id))
            {
                contact.id = debtor.Id; // set from view
            }

            // As with creditors, a fresh Address replaces the contact's own, so a debtor without
            // an address still gets an empty Address object.
            Address address = new Address();
            ConvertAddress(debtor.Address, address); // try parse address
            contact.address = address; // fill form view contact
        }
        #endregion

        #region PropertyConverve
        /// <summary>
        /// Fills six independent sections of inventory.Data. Each present section replaces the
        /// corresponding value wholesale, and a missing XML section leaves the constructed value.
        /// Only the real estate, movable, and cash and valuables paths receive the contacts list,
        /// because only they can carry a mortgage holder.
        /// </summary>
        public void ConvertToInventory(Property property, IList<Contact> contacts, Inventory inventory) // parse Property to inventory
        {
            #region Real Estate
            // Real estate is converted into a new ImmovableProperty rather than merged into
            // inventory.Data.Immovable.
            if (property.RealEstate != null)
            {
                RealEstate realEstate = property.RealEstate; // get real estate object from xml

                ImmovableProperty immovableProperty = new ImmovableProperty(); // create a new instance to call ConvertToImmovable function
                ConvertToImmovable(realEstate, contacts, immovableProperty); // call it

                inventory.Data.Immovable = immovableProperty; // adding property to a form
            }
            #endregion

            #region Movable Property
            // Vehicles are collected into a fresh MovableProperty; categories absent from the XML
            // keep that object's constructed value.
            if (property.MovableProperty != null)
            {
                Movable movable = property.MovableProperty; // get movableProperty xml

                MovableProperty movableProperty = new MovableProperty(); // create new serialized instance
                ConvertToMovableProperty(movable, contacts, movableProperty); // try to convert it

                inventory.Data.Movable = movableProperty;
            }
            #endregion

            #region Bank Accounts
            // Both the wrapper and its array must be present. An empty array still replaces
            // inventory.Data.Accounts with an empty list.
            if (property.BankAccounts != null && property.BankAccounts.BankAccountList != null)
            {
                BankAccount[] bankAccountsList = property.BankAccounts.BankAccountList; // get bank accounts
                List<Accounts> accountsList = new List<Accounts>(); // create new account list instance

                ConvertToAccounts(bankAccountsList, accountsList); // convert account from xml to form object
                inventory.Data.Accounts = accountsList; // adding accounts to a form
            }
            #endregion

            #region Shares
            // Shares follow the same pattern: an empty ListShares array yields an empty list that
            // replaces the form's shares.
            if (property.Shares != null && property.Shares.ListShares != null)
            {
                SharesData[] sharesList = property.Shares.ListShares; // get shares data
                List <Shares> serializedSharesList = new List<Shares>(); // create shares list instance

                ConvertToShares(sharesList, serializedSharesList); // convert shares from xml to form object
                inventory.Data.Shares = serializedSharesList; // adding shares to a form
            }
            #endregion

            #region Other Securities

            // Other securities are converted without the contacts list because
            // ConvertToOtherSecurities maps no mortgage holder.
            if (property.OtherSecurities != null && property.OtherSecurities.ListOtherSecurities != null)
            {
                Securities[] otherSecuritiesList = property.OtherSecurities.ListOtherSecurities; // get other securities from xml
                List<OtherSecurities> serializedList = new List<OtherSecurities>(); // create seriliazed list

                ConvertToOtherSecurities(otherSecuritiesList, serializedList);
                inventory.Data.OtherSecurities = serializedList; // filling a form with other securities
            }
            #endregion

            #region Cash And Valuables
            // All cash and valuable items share one new Cash object, split by their Type into its
            // Fund, Jewelry, Art, Professional and Other lists.
            if (property.CashAndValuables != null && property.CashAndValuables.ListCashAndValuables != null)
            {
                ValuableProperty[] CashAndValuablesList = property.CashAndValuables.ListCashAndValuables; // get cash and valuables collection from xml
                Cash cash = new Cash(); // create Cash Instance

                // The Cash target must already hold those five lists, since ConvertToCash only
                // adds to them.
                ConvertToCash(CashAndValuablesList, contacts, cash);
                inventory.Data.Cash = cash; // adding cash to a form
            }
            #endregion
        }

        /// <summary>
        /// helps convert real estate from xml to immovable form object
        /// </summary>
        /// <param name="realEstate"></param>
        /// <param name="immovableProperty"></param>
        public void ConvertToImmovable(RealEstate realEstate, IList<Contact> contacts, ImmovableProperty immovableProperty)
        {
            #region ImmovableLand
            // Each real estate category below follows the same steps: build a new list, convert
            // every entry with its matching method and assign the list. A missing category keeps
            // the ImmovableProperty's constructed value. Mortgage holders from any category go
            // into the shared contacts list.
            if (realEstate.Lands != null && realEstate.Lands.LandList != null)
            {
                List<ImmovableLand> lands = new List<ImmovableLand>();
                foreach (var land in realEstate.Lands.LandList)
                {
                    ImmovableLand immovableLand = new ImmovableLand();
                    ConvertToImmovableLand(land, contacts, immovableLand);
                    lands.Add(immovableLand);
                }

                immovableProperty.Land = lands;
            }
            #endregion

            #region ImmovableHome
            if (realEstate.Houses != null && realEstate.Houses.HouseList != null)
            {
                List<ImmovableHome> houses = new List<ImmovableHome>();
                foreach (var house in realEstate.Houses.HouseList)
                {
                    ImmovableHome immovableHouse = new ImmovableHome();
                    ConvertToImmovableHome(house, contacts, immovableHouse);
                    houses.Add(immovableHouse);
                }

                immovableProperty.Home = houses;
            }
            #endregion

            #region ImmovableApartments
            if (realEstate.Apartments != null && realEstate.Apartments.ApartmentList != null)
            {
                List<ImmovableApartments> apartments = new List<ImmovableApartments>();
                foreach (var item in realEstate.Apartments.ApartmentList)
                {
                    ImmovableApartments immovableApartment = new ImmovableApartments();
                    ConvertToImmovableAppartment(item, contacts, immovableApartment);
                    apartments.Add(immovableApartment);
                }

                immovableProperty.Apartments = apartments;
            }
            #endregion

            #region ImmovableGarages
            if (realEstate.Garages != null && realEstate.Garages.GarageList != null)
            {
                List<ImmovableGarages> garages = new List<ImmovableGarages>();
                foreach (var garage in realEstate.Garages.GarageList)
                {
                    ImmovableGarages immovableGarage = new ImmovableGarages();
                    ConvertToImmovableGarages(garage, contacts, immovableGarage);
                    garages.Add(immovableGarage);
                }

                immovableProperty.Garages = garages;
            }
            #endregion

            #region ImmovableOther
            if (realEstate.OtherRealEstates != null && realEstate.OtherRealEstates.OtherRealEstateList != null)
            {
                List<ImmovableOther> otherImmovable = new List<ImmovableOther>();
                foreach (var property in realEstate.OtherRealEstates.OtherRealEstateList)
                {
                    ImmovableOther immovableOther = new ImmovableOther();
                    ConvertToImmovableOther(property, contacts, immovableOther);
                    otherImmovable.Add(immovableOther);
                }

                immovableProperty.Other = otherImmovable;
            }
            #endregion
        }

        #region Immovables
        /// <summary>
        /// Maps one land plot. The other four immovable converters repeat this logic with their own
        /// item type code.
        /// </summary>
        public void ConvertToImmovableLand(Land land, IList<Contact> contacts, ImmovableLand immovableLand)
        {
            // The type field stores the enum's numeric value as text, produced by
            // GetTypeEnumToString.
            immovableLand.type = GetTypeEnumToString(DBCommon.ImmovableItemType.Land);
            if (!string.IsNullOrEmpty(land.Name))
            {
                immovableLand.name = land.Name; // set from view
            }

            // A Value of 0 or less leaves cost unset rather than storing "0"; area below follows
            // the same rule.
            if (land.Value > 0)
            {
                immovableLand.cost = land.Value.ToString(); // set from view
            }

            // When an acquisition document element exists its date is always written, even if the
            // date itself was missing and deserialized as DateTime.MinValue; the number and name
            // are copied only when non-empty.
            if (land.AcquisitionBasis != null)
            {
                DateTime date = land.AcquisitionBasis.DocumentDate; // get date to get view string of this date
                immovableLand.purchase_date = land.AcquisitionBasis.DocumentDate.ToShortDateString(); // set from view

                if (!string.IsNullOrEmpty(land.AcquisitionBasis.DocumentNumber))
                {
                    immovableLand.purchase_number = land.AcquisitionBasis.DocumentNumber.ToString(); // set from view
                }

                if (!string.IsNullOrEmpty(land.AcquisitionBasis.DocumentName))
                {
                    immovableLand.purchase_name = land.AcquisitionBasis.DocumentName; // set from view
                }
            }

            // Writes into the item's existing address object, so ImmovableLand must construct one.
            ConvertAddress(land.Address, immovableLand.address); // parse address

            // The ownership type is converted even when the XML value is empty, unlike the movable
            // converters, which skip an empty OwnershipType.
            immovableLand.ownership_type = DBCommon.OwnershipTypeEnumCode(land.OwnershipType).ToString(); // set from view

            if (!string.IsNullOrEmpty(land.OtherOwners))
            {
                immovableLand.ownership = land.OtherOwners; // set from view
            }

            // Share is applied after OtherOwners, so when both are present the ownership field
            // ends up holding the share. Example: OtherOwners "spouse" and Share "1/2" give
            // ownership "1/2".
            if (!string.IsNullOrEmpty(land.Share))
            {
                immovableLand.ownership = land.Share; // set from view
            }

            if (land.Area > 0)
            {
                immovableLand.area = land.Area.ToString(); // set from view
            }

            // The item is linked to its mortgagee only by the holder's Id. A holder without an Id
            // is neither linked nor added as a contact.
            if (land.MortgageHolder != null && !string.IsNullOrEmpty(land.MortgageHolder.Id))
            {
                immovableLand.mortgageeId = land.MortgageHolder.Id; // set from view

                // Adds the holder to the shared contacts list unless an equal id and type_contact
                // pair is already there, so several plots pledged to one holder produce a single
                // contact.
                ConvertToMortgagee(land.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps one house exactly like ConvertToImmovableLand, with the House item type code.
        /// </summary>
        public void ConvertToImmovableHome(House house, IList<Contact> contacts, ImmovableHome immovableHome)
        {
            immovableHome.type = GetTypeEnumToString(DBCommon.ImmovableItemType.House);
            if (!string.IsNullOrEmpty(house.Name))
            {
                immovableHome.name = house.Name; // set from view
            }

            if (house.Value > 0)
            {
                immovableHome.cost = house.Value.ToString(); // set from view
            }

            if (house.AcquisitionBasis != null)
            {
                DateTime date = house.AcquisitionBasis.DocumentDate; // get date to get view string of this date
                immovableHome.purchase_date = house.AcquisitionBasis.DocumentDate.ToShortDateString(); // set from view

                if (!string.IsNullOrEmpty(house.AcquisitionBasis.DocumentNumber))
                {
                    immovableHome.purchase_number = house.AcquisitionBasis.DocumentNumber.ToString(); // set from view
                }

                if (!string.IsNullOrEmpty(house.AcquisitionBasis.DocumentName))
                {
                    immovableHome.purchase_name = house.AcquisitionBasis.DocumentName; // set from view
                }
            }

            ConvertAddress(house.Address, immovableHome.address); // parse address

            immovableHome.ownership_type = DBCommon.OwnershipTypeEnumCode(house.OwnershipType).ToString(); // set from view

            if (!string.IsNullOrEmpty(house.OtherOwners))
            {
                immovableHome.ownership = house.OtherOwners; // set from view
            }

            // As for land, a non-empty Share overwrites any OtherOwners text.
            if (!string.IsNullOrEmpty(house.Share))
            {
                immovableHome.ownership = house.Share; // set from view
            }

            if (house.Area > 0)
            {
                immovableHome.area = house.Area.ToString(); // set from view
            }

            // The mortgageeId on the house refers to the contact id added by ConvertToMortgagee.
            if (house.MortgageHolder != null && !string.IsNullOrEmpty(house.MortgageHolder.Id))
            {
                immovableHome.mortgageeId = house.MortgageHolder.Id; // set from view

                ConvertToMortgagee(house.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps one apartment exactly like ConvertToImmovableLand, with the Apartment item type
        /// code.
        /// </summary>
        public void ConvertToImmovableAppartment(Apartment apartment, IList<Contact> contacts, ImmovableApartments immovableApartment)
        {
            immovableApartment.type = GetTypeEnumToString(DBCommon.ImmovableItemType.Apartment);

            if (!string.IsNullOrEmpty(apartment.Name))
            {
                immovableApartment.name = apartment.Name; // set from view
            }

            if (apartment.Value > 0)
            {
                immovableApartment.cost = apartment.Value.ToString(); // set from view
            }

            if (apartment.AcquisitionBasis != null)
            {
                DateTime date = apartment.AcquisitionBasis.DocumentDate;
                immovableApartment.purchase_date = apartment.AcquisitionBasis.DocumentDate.ToShortDateString(); // set from view

                if (!string.IsNullOrEmpty(apartment.AcquisitionBasis.DocumentNumber))
                {
                    immovableApartment.purchase_number = apartment.AcquisitionBasis.DocumentNumber.ToString(); // set from view
                }

                if (!string.IsNullOrEmpty(apartment.AcquisitionBasis.DocumentName))
                {
                    immovableApartment.purchase_name = apartment.AcquisitionBasis.DocumentName; // set from view
                }
            }

            ConvertAddress(apartment.Address, immovableApartment.address); // parse data

            immovableApartment.ownership_type = DBCommon.OwnershipTypeEnumCode(apartment.OwnershipType).ToString(); // set from view

            if (!string.IsNullOrEmpty(apartment.OtherOwners))
            {
                immovableApartment.ownership = apartment.OtherOwners; // set from view
            }

            // Share wins over OtherOwners here as well.
            if (!string.IsNullOrEmpty(apartment.Share))
            {
                immovableApartment.ownership = apartment.Share; // set from view
            }

            if (apartment.Area > 0)
            {
                immovableApartment.area = apartment.Area.ToString(); // set from view
            }

            // Only a holder with a non-empty Id is linked and recorded as a contact.
            if (apartment.MortgageHolder != null && !string.IsNullOrEmpty(apartment.MortgageHolder.Id))
            {
                immovableApartment.mortgageeId = apartment.MortgageHolder.Id; // set from view

                ConvertToMortgagee(apartment.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps one garage exactly like ConvertToImmovableLand, with the Garage item type code.
        /// </summary>
        public void ConvertToImmovableGarages(Garage garage, IList<Contact> contacts, ImmovableGarages immovableGarage)
        {
            immovableGarage.type = GetTypeEnumToString(DBCommon.ImmovableItemType.Garage);

            if (!string.IsNullOrEmpty(garage.Name))
            {
                immovableGarage.name = garage.Name; // set from view
            }

            if (garage.Value > 0)
            {
                immovableGarage.cost = garage.Value.ToString(); // set from view
            }

            if (garage.AcquisitionBasis != null)
            {
                DateTime date = garage.AcquisitionBasis.DocumentDate;
                immovableGarage.purchase_date = garage.AcquisitionBasis.DocumentDate.ToShortDateString(); // set from view

                if (!string.IsNullOrEmpty(garage.AcquisitionBasis.DocumentNumber))
                {
                    immovableGarage.purchase_number = garage.AcquisitionBasis.DocumentNumber.ToString(); // set from view
                }

                if (!string.IsNullOrEmpty(garage.AcquisitionBasis.DocumentName))
                {
                    immovableGarage.purchase_name = garage.AcquisitionBasis.DocumentName; // set from view
                }
            }

            ConvertAddress(garage.Address, immovableGarage.address); // parse data

            immovableGarage.ownership_type = DBCommon.OwnershipTypeEnumCode(garage.OwnershipType).ToString(); // set from view

            if (!string.IsNullOrEmpty(garage.OtherOwners))
            {
                immovableGarage.ownership = garage.OtherOwners; // set from view
            }

            // A non-empty Share overwrites OtherOwners.
            if (!string.IsNullOrEmpty(garage.Share))
            {
                immovableGarage.ownership = garage.Share; // set from view
            }

            if (garage.Area > 0)
            {
                immovableGarage.area = garage.Area.ToString(); // set from view
            }

            // Links the garage to the holder by Id and records that holder once in the contacts
            // list.
            if (garage.MortgageHolder != null && !string.IsNullOrEmpty(garage.MortgageHolder.Id))
            {
                immovableGarage.mortgageeId = garage.MortgageHolder.Id; // set from view

                ConvertToMortgagee(garage.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps any other real estate like the land converter, with the Other item type code. Here
        /// ownership_type is set before the address, an order that has no effect because the two
        /// steps touch separate fields.
        /// </summary>
        public void ConvertToImmovableOther(OtherRealEstate otherRealEstate, IList<Contact> contacts, ImmovableOther immovableOther)
        {
            immovableOther.type = GetTypeEnumToString(DBCommon.ImmovableItemType.Other);

            if (!string.IsNullOrEmpty(otherRealEstate.Name))
            {
                immovableOther.name = otherRealEstate.Name; // set from view
            }

            if (otherRealEstate.Value > 0)
            {
                immovableOther.cost = otherRealEstate.Value.ToString(); // set from view
            }

            if (otherRealEstate.AcquisitionBasis != null)
            {
                DateTime date = otherRealEstate.AcquisitionBasis.DocumentDate; // get date to get view string of this date
                immovableOther.purchase_date = otherRealEstate.AcquisitionBasis.DocumentDate.ToShortDateString(); // set from view

                if (!string.IsNullOrEmpty(otherRealEstate.AcquisitionBasis.DocumentNumber))
                {
                    immovableOther.purchase_number = otherRealEstate.AcquisitionBasis.DocumentNumber.ToString(); // set from view
                }

                if (!string.IsNullOrEmpty(otherRealEstate.AcquisitionBasis.DocumentName))
                {
                    immovableOther.purchase_name = otherRealEstate.AcquisitionBasis.DocumentName; // set from view
                }
            }

            immovableOther.ownership_type = DBCommon.OwnershipTypeEnumCode(otherRealEstate.OwnershipType).ToString(); // set from view

            ConvertAddress(otherRealEstate.Address, immovableOther.address); // parse address

            if (!string.IsNullOrEmpty(otherRealEstate.OtherOwners))
            {
                immovableOther.ownership = otherRealEstate.OtherOwners; // set from view
            }

            // Share again takes precedence over OtherOwners when both are present.
            if (!string.IsNullOrEmpty(otherRealEstate.Share))
            {
                immovableOther.ownership = otherRealEstate.Share; // set from view
            }

            if (otherRealEstate.Area > 0)
            {
                immovableOther.area = otherRealEstate.Area.ToString(); // set from view
            }

            // Links the item to its mortgagee by Id and records the holder as a contact.
            if (otherRealEstate.MortgageHolder != null && !string.IsNullOrEmpty(otherRealEstate.MortgageHolder.Id))
            {
                immovableOther.mortgageeId = otherRealEstate.MortgageHolder.Id; // set from view
                ConvertToMortgagee(otherRealEstate.MortgageHolder, contacts);
            }
        }
        #endregion

        #region MovableConvertion
        /// <summary>
        /// Converts each of the seven vehicle categories into its own new list using the matching
        /// per-item method. A category missing from the XML keeps MovableProperty's constructed
        /// value. All categories share the same contacts list for mortgage holders.
        /// </summary>
        public void ConvertToMovableProperty(Movable movableXml, IList<Contact> contacts, MovableProperty movableProperty)
        {
            #region Movable Cars
            // Both the category element and its array must be present; an empty array still
            // produces an empty Cars list.
            if (movableXml.PassengerCars != null && movableXml.PassengerCars.PassengerCarList != null)
            {
                List<MovableCars> serializedMovableCars = new List<MovableCars>();

                foreach (var item in movableXml.PassengerCars.PassengerCarList)
                {
                    MovableCars movableCars = new MovableCars();
                    ConvertToMovableCar(item, contacts, movableCars);
                    serializedMovableCars.Add(movableCars);
                }

                movableProperty.Cars = serializedMovableCars;
            }
            #endregion

            #region Movable Lorries
            // Trucks go to the Lorries list.
            if (movableXml.Trucks != null && movableXml.Trucks.TruckList != null)
            {
                List<MovableLorries> serializedMovableLoriers = new List<MovableLorries>();

                foreach (var item in movableXml.Trucks.TruckList)
                {
                    MovableLorries movableLorries = new MovableLorries();
                    ConvertToMovableLoriers(item, contacts, movableLorries);
                    serializedMovableLoriers.Add(movableLorries);
                }

                movableProperty.Lorries = serializedMovableLoriers;
            }
            #endregion

            #region Movable Agricultural
            if (movableXml.Agriculturals != null && movableXml.Agriculturals.AgriculturalList != null)
            {
                List<MovableAgricultural> serializedMovableAgricultural = new List<MovableAgricultural>();

                foreach (var item in movableXml.Agriculturals.AgriculturalList)
                {
                    MovableAgricultural movableAgricultural = new MovableAgricultural();
                    ConvertToMovableAgricultural(item, contacts, movableAgricultural);
                    serializedMovableAgricultural.Add(movableAgricultural);
                }

                movableProperty.Agricultural = serializedMovableAgricultural;
            }
            #endregion

            #region Movable Moto
            // Motorcycles are read from MotocycleList into the Moto list.
            if (movableXml.Motorcycles != null && movableXml.Motorcycles.MotocycleList != null)
            {
                List<MovableMoto> serializedMovableMoto = new List<MovableMoto>();

                foreach (var item in movableXml.Motorcycles.MotocycleList)
                {
                    MovableMoto movableMoto = new MovableMoto();
                    ConvertToMovableMoto(item, contacts, movableMoto);
                    serializedMovableMoto.Add(movableMoto);
                }

                movableProperty.Moto = serializedMovableMoto;
            }
            #endregion

            #region Movable Air
            if (movableXml.Airs != null && movableXml.Airs.AirList != null)
            {
                List<MovableAir> serializedMovableAir = new List<MovableAir>();

                foreach (var item in movableXml.Airs.AirList)
                {
                    MovableAir movableAir = new MovableAir();
                    ConvertToMovableAir(item, contacts, movableAir);
                    serializedMovableAir.Add(movableAir);
                }

                movableProperty.Air = serializedMovableAir;
            }
            #endregion

            #region Movable Water
            if (movableXml.Waters != null && movableXml.Waters.WaterList != null)
            {
                List<MovableWater> serializedMovableWater = new List<MovableWater>();

                foreach (var item in movableXml.Waters.WaterList)
                {
                    MovableWater movableWater = new MovableWater();
                    ConvertToMovableWater(item, contacts, movableWater);
                    serializedMovableWater.Add(movableWater);
                }

                movableProperty.Water = serializedMovableWater;
            }
            #endregion

            #region Movable Other
            if (movableXml.OtherVehicles != null && movableXml.OtherVehicles.OtherVehicleList != null)
            {
                List<MovableOther> serializedOtherVehicle = new List<MovableOther>();

                foreach (var item in movableXml.OtherVehicles.OtherVehicleList)
                {
                    MovableOther movableOther = new MovableOther();
                    ConvertToMovableOther(item, contacts, movableOther);
                    serializedOtherVehicle.Add(movableOther);
                }

                movableProperty.Other = serializedOtherVehicle;
            }
            #endregion
        }

        /// <summary>
        /// Maps a passenger car. The other six vehicle converters below repeat this sequence with
        /// their own default label and MovableItemType.
        /// </summary>
        public void ConvertToMovableCar(PassengerCar passengerCar, IList<Contact> contacts, MovableCars movableCars)
        {
            // The address is merged into the object's existing address, which must already be
            // constructed. The same merge runs again further down with the same source, writing
            // the same values.
            ConvertAddress(passengerCar.Address, movableCars.address); // try to convert address

            // A fixed default label that stays only when the XML has no Brand; a non-empty Brand
            // replaces it near the end of the method.
            movableCars.name = "Легковой автомобиль"; // set from view
            if (!string.IsNullOrEmpty(passengerCar.Model))
            {
                movableCars.model = passengerCar.Model; // set from view
            }

            if (!string.IsNullOrEmpty(passengerCar.Year))
            {
                movableCars.year = passengerCar.Year; // set from view
            }

            // Stores the numeric value of MovableItemType.Car as text.
            movableCars.type = GetTypeEnumToString(DBCommon.MovableItemType.Car);

            // Unlike real estate, an empty OwnershipType skips the conversion and leaves
            // ownership_type as constructed.
            if (!string.IsNullOrEmpty(passengerCar.OwnershipType))
            {
                movableCars.ownership_type = DBCommon.OwnershipTypeEnumCode(passengerCar.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(passengerCar.OtherOwners))
            {
                movableCars.ownership = passengerCar.OtherOwners; // set from view
            }

            // Assigned after OtherOwners, so a non-empty Share replaces the other-owners text.
            if (!string.IsNullOrEmpty(passengerCar.Share))
            {
                movableCars.ownership = passengerCar.Share; // set from view
            }

            if (!string.IsNullOrEmpty(passengerCar.VIN))
            {
                movableCars.identification_number = passengerCar.VIN; // set from view
            }

            ConvertAddress(passengerCar.Address, movableCars.address); // parse address

            // Only a positive price is stored; 0 leaves cost as constructed.
            if (passengerCar.Price > 0)
            {
                movableCars.cost = passengerCar.Price.ToString(); // set from view
            }

            // Example: Brand "Lada" with Model "Granta" gives name "Lada" and model "Granta"; with
            // no Brand, name keeps the default label.
            if (!string.IsNullOrEmpty(passengerCar.Brand))
            {
                movableCars.name = passengerCar.Brand; // set from view
            }

            // A holder without an Id is ignored entirely, so the car gets no mortgageeId and no
            // contact is added.
            if (passengerCar.MortgageHolder != null && !string.IsNullOrEmpty(passengerCar.MortgageHolder.Id))
            {
                movableCars.mortgageeId = passengerCar.MortgageHolder.Id; // set from view

                ConvertToMortgagee(passengerCar.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps a truck like ConvertToMovableCar, with its own default label and the Truck item
        /// type.
        /// </summary>
        public void ConvertToMovableLoriers(Truck truck, IList<Contact> contacts, MovableLorries movableLorries)
        {
            ConvertAddress(truck.Address, movableLorries.address); // try to convert address

            movableLorries.name = "Грузовой автомобиль"; // set from view
            if (!string.IsNullOrEmpty(truck.Model))
            {
                movableLorries.model = truck.Model; // set from view
            }

            if (!string.IsNullOrEmpty(truck.Year))
            {
                movableLorries.year = truck.Year; // set from view
            }

            movableLorries.type = GetTypeEnumToString(DBCommon.MovableItemType.Truck);

            if (!string.IsNullOrEmpty(truck.OwnershipType))
            {
                movableLorries.ownership_type = DBCommon.OwnershipTypeEnumCode(truck.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(truck.OtherOwners))
            {
                movableLorries.ownership = truck.OtherOwners; // set from view
            }

            // A non-empty Share overwrites OtherOwners.
            if (!string.IsNullOrEmpty(truck.Share))
            {
                movableLorries.ownership = truck.Share; // set from view
            }

            if (!string.IsNullOrEmpty(truck.VIN))
            {
                movableLorries.identification_number = truck.VIN; // set from view
            }

            ConvertAddress(truck.Address, movableLorries.address); // parse address

            if (truck.Price > 0)
            {
                movableLorries.cost = truck.Price.ToString(); // set from view
            }

            // A non-empty Brand replaces the default label set at the top.
            if (!string.IsNullOrEmpty(truck.Brand))
            {
                movableLorries.name = truck.Brand; // set from view
            }

            if (truck.MortgageHolder != null && !string.IsNullOrEmpty(truck.MortgageHolder.Id))
            {
                movableLorries.mortgageeId = truck.MortgageHolder.Id; // set from view

                ConvertToMortgagee(truck.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps agricultural machinery like ConvertToMovableCar, with the Agricultural item type.
        /// </summary>
        public void ConvertToMovableAgricultural(Agricultural agricultural, IList<Contact> contacts, MovableAgricultural movableAgricultural)
        {
            ConvertAddress(agricultural.Address, movableAgricultural.address); // try to convert address

            movableAgricultural.name = "Сельскохозяйственная техника"; // set from view
            if (!string.IsNullOrEmpty(agricultural.Model))
            {
                movableAgricultural.model = agricultural.Model; // set from view
            }

            if (!string.IsNullOrEmpty(agricultural.Year))
            {
                movableAgricultural.year = agricultural.Year; // set from view
            }

            movableAgricultural.type = GetTypeEnumToString(DBCommon.MovableItemType.Agricultural);

            if (!string.IsNullOrEmpty(agricultural.OwnershipType))
            {
                movableAgricultural.ownership_type = DBCommon.OwnershipTypeEnumCode(agricultural.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(agricultural.OtherOwners))
            {
                movableAgricultural.ownership = agricultural.OtherOwners; // set from view
            }

            if (!string.IsNullOrEmpty(agricultural.Share))
            {
                movableAgricultural.ownership = agricultural.Share; // set from view
            }

            if (!string.IsNullOrEmpty(agricultural.VIN))
            {
                movableAgricultural.identification_number = agricultural.VIN; // set from view
            }

            ConvertAddress(agricultural.Address, movableAgricultural.address); // parse address

            if (agricultural.Price > 0)
            {
                movableAgricultural.cost = agricultural.Price.ToString(); // set from view
            }

            // A non-empty Brand replaces the default label.
            if (!string.IsNullOrEmpty(agricultural.Brand))
            {
                movableAgricultural.name = agricultural.Brand; // set from view
            }

            if (agricultural.MortgageHolder != null && !string.IsNullOrEmpty(agricultural.MortgageHolder.Id))
            {
                movableAgricultural.mortgageeId = agricultural.MortgageHolder.Id; // set from view

                ConvertToMortgagee(agricultural.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps a motorcycle like ConvertToMovableCar, with the Moto item type.
        /// </summary>
        public void ConvertToMovableMoto(Motorcycle motorcycle, IList<Contact> contacts, MovableMoto movableMoto)
        {
            ConvertAddress(motorcycle.Address, movableMoto.address); // try to convert address

            movableMoto.name = "Мотоцикл"; // set from view
            if (!string.IsNullOrEmpty(motorcycle.Model))
            {
                movableMoto.model = motorcycle.Model; // set from view
            }

            if (!string.IsNullOrEmpty(motorcycle.Year))
            {
                movableMoto.year = motorcycle.Year; // set from view
            }

            movableMoto.type = GetTypeEnumToString(DBCommon.MovableItemType.Moto);

            if (!string.IsNullOrEmpty(motorcycle.OwnershipType))
            {
                movableMoto.ownership_type = DBCommon.OwnershipTypeEnumCode(motorcycle.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(motorcycle.OtherOwners))
            {
                movableMoto.ownership = motorcycle.OtherOwners; // set from view
            }

            if (!string.IsNullOrEmpty(motorcycle.Share))
            {
                movableMoto.ownership = motorcycle.Share; // set from view
            }

            if (!string.IsNullOrEmpty(motorcycle.VIN))
            {
                movableMoto.identification_number = motorcycle.VIN; // set from view
            }

            ConvertAddress(motorcycle.Address, movableMoto.address); // parse address

            if (motorcycle.Price > 0)
            {
                movableMoto.cost = motorcycle.Price.ToString(); // set from view
            }

            // A non-empty Brand replaces the default label.
            if (!string.IsNullOrEmpty(motorcycle.Brand))
            {
                movableMoto.name = motorcycle.Brand; // set from view
            }

            if (motorcycle.MortgageHolder != null && !string.IsNullOrEmpty(motorcycle.MortgageHolder.Id))
            {
                movableMoto.mortgageeId = motorcycle.MortgageHolder.Id; // set from view

                ConvertToMortgagee(motorcycle.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps an aircraft like ConvertToMovableCar, with the Air item type. The identification
        /// number still comes from the VIN field of the XML item.
        /// </summary>
        public void ConvertToMovableAir(Air air, IList<Contact> contacts, MovableAir movableAir)
        {
            ConvertAddress(air.Address, movableAir.address); // try to convert address

            movableAir.name = "Воздушный транспорт"; // set from view
            if (!string.IsNullOrEmpty(air.Model))
            {
                movableAir.model = air.Model; // set from view
            }

            if (!string.IsNullOrEmpty(air.Year))
            {
                movableAir.year = air.Year; // set from view
            }

            movableAir.type = GetTypeEnumToString(DBCommon.MovableItemType.Air);

            if (!string.IsNullOrEmpty(air.OwnershipType))
            {
                movableAir.ownership_type = DBCommon.OwnershipTypeEnumCode(air.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(air.OtherOwners))
            {
                movableAir.ownership = air.OtherOwners; // set from view
            }

            if (!string.IsNullOrEmpty(air.Share))
            {
                movableAir.ownership = air.Share; // set from view
            }

            if (!string.IsNullOrEmpty(air.VIN))
            {
                movableAir.identification_number = air.VIN; // set from view
            }

            ConvertAddress(air.Address, movableAir.address); // parse address

            if (air.Price > 0)
            {
                movableAir.cost = air.Price.ToString(); // set from view
            }

            // A non-empty Brand replaces the default label.
            if (!string.IsNullOrEmpty(air.Brand))
            {
                movableAir.name = air.Brand; // set from view
            }

            if (air.MortgageHolder != null && !string.IsNullOrEmpty(air.MortgageHolder.Id))
            {
                movableAir.mortgageeId = air.MortgageHolder.Id; // set from view

                ConvertToMortgagee(air.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps a water vessel like ConvertToMovableCar, with the Water item type.
        /// </summary>
        public void ConvertToMovableWater(Water water, IList<Contact> contacts, MovableWater movableWater)
        {
            ConvertAddress(water.Address, movableWater.address); // try to convert address

            movableWater.name = "Водный транспорт"; // set from view
            if (!string.IsNullOrEmpty(water.Model))
            {
                movableWater.model = water.Model; // set from view
            }

            if (!string.IsNullOrEmpty(water.Year))
            {
                movableWater.year = water.Year; // set from view
            }

            movableWater.type = GetTypeEnumToString(DBCommon.MovableItemType.Water);

            if (!string.IsNullOrEmpty(water.OwnershipType))
            {
                movableWater.ownership_type = DBCommon.OwnershipTypeEnumCode(water.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(water.OtherOwners))
            {
                movableWater.ownership = water.OtherOwners; // set from view
            }

            if (!string.IsNullOrEmpty(water.Share))
            {
                movableWater.ownership = water.Share; // set from view
            }

            if (!string.IsNullOrEmpty(water.VIN))
            {
                movableWater.identification_number = water.VIN; // set from view
            }

            ConvertAddress(water.Address, movableWater.address); // parse address

            if (water.Price > 0)
            {
                movableWater.cost = water.Price.ToString(); // set from view
            }

            // A non-empty Brand replaces the default label.
            if (!string.IsNullOrEmpty(water.Brand))
            {
                movableWater.name = water.Brand; // set from view
            }

            if (water.MortgageHolder != null && !string.IsNullOrEmpty(water.MortgageHolder.Id))
            {
                movableWater.mortgageeId = water.MortgageHolder.Id; // set from view

                ConvertToMortgagee(water.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Maps any other vehicle like ConvertToMovableCar, with MovableItemType.Other.
        /// </summary>
        public void ConvertToMovableOther(OtherVehicle otherVehicle, IList<Contact> contacts, MovableOther movableOther)
        {
            ConvertAddress(otherVehicle.Address, movableOther.address); // try to convert address

            movableOther.name = "Иные транспортные средства"; // set from view
            if (!string.IsNullOrEmpty(otherVehicle.Model))
            {
                movableOther.model = otherVehicle.Model; // set from view
            }

            if (!string.IsNullOrEmpty(otherVehicle.Year))
            {
                movableOther.year = otherVehicle.Year; // set from view
            }

            movableOther.type = GetTypeEnumToString(DBCommon.MovableItemType.Other);

            if (!string.IsNullOrEmpty(otherVehicle.OwnershipType))
            {
                movableOther.ownership_type = DBCommon.OwnershipTypeEnumCode(otherVehicle.OwnershipType).ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(otherVehicle.OtherOwners))
            {
                movableOther.ownership = otherVehicle.OtherOwners; // set from view
            }

            if (!string.IsNullOrEmpty(otherVehicle.Share))
            {
                movableOther.ownership = otherVehicle.Share; // set from view
            }

            if (!string.IsNullOrEmpty(otherVehicle.VIN))
            {
                movableOther.identification_number = otherVehicle.VIN; // set from view
            }

            ConvertAddress(otherVehicle.Address, movableOther.address); // parse address

            if (otherVehicle.Price > 0)
            {
                movableOther.cost = otherVehicle.Price.ToString(); // set from view
            }

            if (!string.IsNullOrEmpty(otherVehicle.Brand))
            {
                movableOther.name = otherVehicle.Brand; // set from view
            }

            // Links by holder Id and records the holder in the shared contacts list.
            if (otherVehicle.MortgageHolder != null && !string.IsNullOrEmpty(otherVehicle.MortgageHolder.Id))
            {
                movableOther.mortgageeId = otherVehicle.MortgageHolder.Id; // set from view

                ConvertToMortgagee(otherVehicle.MortgageHolder, contacts);
            }
        }
        #endregion
        #region BankAccountsConvert

        /// <summary>
        /// Appends one Accounts entry per XML bank account to accountList without clearing it
        /// first. A null element inside the array throws NullReferenceException on its first member
        /// access.
        /// </summary>
        public void ConvertToAccounts(BankAccount[] bankAccountList, List<Accounts> accountList)
        {
            foreach (var bankAccountXml in bankAccountList)
            {
                Accounts accounts = new Accounts(); // serialized class
                Address address = new Address();
                // Every account gets a new Address, so an account without an address element still
                // carries an empty Address object.
                ConvertAddress(bankAccountXml.Address, address); // try to convert address
                accounts.address = address; // fill serialized class

                if (!string.IsNullOrEmpty(bankAccountXml.BankName))
                {
                    accounts.name = bankAccountXml.BankName; // set from view 
                }

                if (!string.IsNullOrEmpty(bankAccountXml.Currency))
                {
                    // The currency code is turned into a currency name by DBCommon before storing;
                    // an empty code leaves valuta as constructed.
                    accounts.valuta = DBCommon.ValutaNameByCode(bankAccountXml.Currency); // set from view
                }

                DateTime date = bankAccountXml.OpenDate;
                // The opening date is always written, in the current culture's short date format,
                // even when the XML had none and the value is DateTime.MinValue.
                accounts.date_opening = bankAccountXml.OpenDate.ToShortDateString(); // set from view

                // A balance of 0 or below leaves the field as constructed instead of writing "0".
                if (bankAccountXml.Balance > 0)
                {
                    accounts.balance = bankAccountXml.Balance.ToString(); // set from view
                }

                if (!string.IsNullOrEmpty(bankAccountXml.AccountNumber))
                {
                    accounts.account_number = bankAccountXml.AccountNumber; // set from view
                }

                // The account type is mapped on every entry without an emptiness check, so
                // DBCommon.BankAccountTypeName receives whatever the XML held, including null.
                accounts.type = DBCommon.BankAccountTypeName(bankAccountXml.AccountType);

                if (!string.IsNullOrEmpty(bankAccountXml.BIK))
                {
                    accounts.account_bik = bankAccountXml.BIK; // set from view
                }

                // Entries are appended in XML order.
                accountList.Add(accounts); // fill current account list
            }
        }
        #endregion
        #region Convert Shares
        /// <summary>
        /// Appends one Shares entry per XML holding to sharesList, in XML order.
        /// </summary>
        public void ConvertToShares(SharesData[] sharesDataList, List<Shares> sharesList)
        {
            foreach (var shareXml in sharesDataList)
            {
                Shares sharesSerialization = new Shares(); // serialized class
                Address address = new Address();
                ConvertAddress(shareXml.Address, address); // we need a try convert address
                sharesSerialization.address = address; // fill serialized class

                if (!string.IsNullOrEmpty(shareXml.CompanyName))
                {
                    sharesSerialization.name = shareXml.CompanyName; // set from view
                }

                if (!string.IsNullOrEmpty(shareXml.LegalForm))
                {
                    // The legal form name is looked up in DBCommon and its result stored as text.
                    sharesSerialization.form_incorporation = DBCommon.SharesTypeByName(shareXml.LegalForm).ToString(); // set from view
                }

                if (shareXml.AuthorizedCapital > 0)
                {
                    sharesSerialization.capital = shareXml.AuthorizedCapital.ToString(); // set from view
                }

                // Only a positive share is copied into proportion_stock; 0 leaves it as
                // constructed.
                if (shareXml.Share > 0)
                {
                    sharesSerialization.proportion_stock = shareXml.Share.ToString(); // set from view
                }

                // The participation document's date is written whenever the basis element exists,
                // while its name and number are copied only when non-empty.
                if (shareXml.ParticipationBasis != null)
                {
                    if (!string.IsNullOrEmpty(shareXml.ParticipationBasis.DocumentName))
                    {
                        sharesSerialization.participation_agreement = shareXml.ParticipationBasis.DocumentName; // set from view
                    }

                    DateTime date = shareXml.ParticipationBasis.DocumentDate;
                    sharesSerialization.participation_date = shareXml.ParticipationBasis.DocumentDate.ToShortDateString(); // set from view

                    if (!string.IsNullOrEmpty(shareXml.ParticipationBasis.DocumentNumber))
                    {
                        sharesSerialization.participation_number = shareXml.ParticipationBasis.DocumentNumber; // set from view
                    }
                }

                sharesList.Add(sharesSerialization); // fill accaunts list
            }
        }
        #endregion
        #region OtherSecurities
        /// <summary>
        /// Appends one OtherSecurities entry per XML security to the given list. No address or
        /// mortgage holder is mapped for securities.
        /// </summary>
        public void ConvertToOtherSecurities(Securities[] securitiesListXml, List<OtherSecurities> otherSecuritiesList)
        {
            foreach (var securitiesXml in securitiesListXml)
            {
                OtherSecurities otherSecurities = new OtherSecurities(); // serialized class

                if (!string.IsNullOrEmpty(securitiesXml.SecurityType))
                {
                    // The security type code is stored as the display name returned by DBCommon.
                    otherSecurities.name = DBCommon.SecurityTypeNameByCode(securitiesXml.SecurityType); // set from view
                }

                if (!string.IsNullOrEmpty(securitiesXml.Issuer))
                {
                    otherSecurities.person_released_security = securitiesXml.Issuer; // set from view
                }

                // Quantity, nominal and total value are each copied only when above zero, so a
                // zero quantity leaves total as constructed.
                if (securitiesXml.Quantity > 0)
                {
                    otherSecurities.total = securitiesXml.Quantity.ToString(); // set from view
                }

                if (securitiesXml.NominalValue > 0)
                {
                    otherSecurities.nominal = securitiesXml.NominalValue.ToString(); // set from view
                }

                if (securitiesXml.TotalValue > 0)
                {
                    otherSecurities.total_cost = securitiesXml.TotalValue.ToString(); // set from view
                }

                otherSecuritiesList.Add(otherSecurities); // try to fill other securities list
            }
        }
        #endregion
        #region Cash

        /// <summary>
        /// Routes each item to the matching list on cashList by its Type. Items whose Type is none
        /// of the five constants, including a null Type, are dropped with no error. The lists are
        /// appended to, not replaced.
        /// </summary>
        public void ConvertToCash(ValuableProperty[] cashAndValuablesXml, IList<Contact> contacts, Cash cashList)
        {
            foreach (var cashAndValuablesXmlItem in cashAndValuablesXml)
            {
                Cash cash = new Cash(); // create Cash Instance

                // Example: an item with Type "Jewelry" is converted by ConvertToCashJewelry and
                // added to cashList.Jewelry; an item with Type "Stocks" reaches no case and is
                // left out.
                switch (cashAndValuablesXmlItem.Type)
                {
                    // Cash items go to the Fund list; the other four types each have their own
                    // list on the same Cash object.
                    case CASH:
                        var cashFund = new CashFund();
                        ConvertToCashAccounts(cashAndValuablesXmlItem, contacts, cashFund); // try to convert case accounts

                        cashList.Fund.Add(cashFund); // add cache to serialized classs
                        break;
                    case JEWELRY:
                        var cashJewelry = new CashJewelry();
                        ConvertToCashJewelry(cashAndValuablesXmlItem, contacts, cashJewelry);

                        cashList.Jewelry.Add(cashJewelry);
                        break;
                    case ART:
                        var cashArt = new CashArt();
                        ConvertToCashArt(cashAndValuablesXmlItem, contacts, cashArt);

                        cashList.Art.Add(cashArt);
                        break;
                    case PROFESSIONALEQUIPMENT:
                        var cashProfessional = new CashProfessional();
                        ConvertToCashProfessional(cashAndValuablesXmlItem, contacts, cashProfessional);

                        cashList.Professional.Add(cashProfessional);
                        break;
                    case OTHER:
                        var cashOther = new CashOther();
                        ConvertToCashOther(cashAndValuablesXmlItem, contacts, cashOther);

                        cashList.Other.Add(cashOther);
                        break;
                }
            }
        }

        /// <summary>
        /// Fills a cash fund entry. The default name is overwritten only by a non-empty Name from
        /// the XML.
        /// </summary>
        public void ConvertToCashAccounts(ValuableProperty cashAndValuables, IList<Contact> contacts, CashFund cashFund)
        {
            cashFund.name = "Наличные денежные средства";
            if (!string.IsNullOrEmpty(cashAndValuables.Name))
            {
                cashFund.name = cashAndValuables.Name; // set from view
            }

            if (cashAndValuables.Amount > 0)
            {
                cashFund.cost_sum = cashAndValuables.Amount.ToString(); // set from view
            }

            // Enum.GetHashCode on an int-backed enum returns the member's numeric value, so this
            // stores that value minus one. Example: a member value of 1 gives "0". The valuable
            // converters below add one instead.
            cashFund.type = (DBCommon.CashItemType.Money.GetHashCode() - 1).ToString(); // set from view

            // Links the fund to its holder by Id and records the holder once in the contacts list.
            if (cashAndValuables.MortgageHolder != null && !string.IsNullOrEmpty(cashAndValuables.MortgageHolder.Id))
            {
                cashFund.mortgageeId = cashAndValuables.MortgageHolder.Id; // set from view

                ConvertToMortgagee(cashAndValuables.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Fills a jewelry entry: default name, positive amount, type code, storage location and
        /// mortgage holder.
        /// </summary>
        public void ConvertToCashJewelry(ValuableProperty cashAndValuables, IList<Contact> contacts, CashJewelry cashJewelry)
        {
            cashJewelry.name = "Ювелирные изделия";
            if (!string.IsNullOrEmpty(cashAndValuables.Name))
            {
                cashJewelry.name = cashAndValuables.Name; // set from view
            }

            if (cashAndValuables.Amount > 0)
            {
                cashJewelry.cost_sum = cashAndValuables.Amount.ToString(); // set from view
            }

            // Stores the enum member's numeric value plus one. Example: a member value of 2 gives
            // "3".
            cashJewelry.type = (DBCommon.ValuablePropertyItemType.Jewelry.GetHashCode() + 1).ToString(); // set from view

            // An empty StorageType leaves location_type and the address as constructed. Any
            // non-empty value other than the exact enum name "Address", compared case-sensitively,
            // counts as a deposit safe box and its StorageAddress is ignored.
            if (!string.IsNullOrEmpty(cashAndValuables.StorageType))
            {
                if (cashAndValuables.StorageType == DBCommon.StorageType.Address.ToString())
                {
                    cashJewelry.location_type = GetTypeEnumToString(DBCommon.StorageType.Address);

                    // The storage address is merged into the entry's existing address object only
                    // in the Address case.
                    ConvertAddress(cashAndValuables.StorageAddress, cashJewelry.address); // try to convert address
                }
                else
                {
                    cashJewelry.location_type = GetTypeEnumToString(DBCommon.StorageType.DepositSafeBox);
                }
            }

            // Only a holder with a non-empty Id is linked and recorded as a contact.
            if (cashAndValuables.MortgageHolder != null && !string.IsNullOrEmpty(cashAndValuables.MortgageHolder.Id))
            {
                cashJewelry.mortgageeId = cashAndValuables.MortgageHolder.Id; // set from view

                ConvertToMortgagee(cashAndValuables.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Fills an art entry the same way as ConvertToCashJewelry, with the Art type code.
        /// </summary>
        public void ConvertToCashArt(ValuableProperty cashAndValuables, IList<Contact> contacts, CashArt cashArt)
        {
            cashArt.name = "Предметы искусства";
            if (!string.IsNullOrEmpty(cashAndValuables.Name))
            {
                cashArt.name = cashAndValuables.Name; // set from view
            }

            if (cashAndValuables.Amount > 0)
            {
                cashArt.cost_sum = cashAndValuables.Amount.ToString(); // set from view
            }

            cashArt.type = (DBCommon.ValuablePropertyItemType.Art.GetHashCode() + 1).ToString(); // set from view

            if (!string.IsNullOrEmpty(cashAndValuables.StorageType))
            {
                // Only the exact text "Address" selects the address branch; any other non-empty
                // value maps to a deposit safe box.
                if (cashAndValuables.StorageType == DBCommon.StorageType.Address.ToString())
                {
                    cashArt.location_type = GetTypeEnumToString(DBCommon.StorageType.Address);

                    ConvertAddress(cashAndValuables.StorageAddress, cashArt.address); // try to convert address
                }
                else
                {
                    cashArt.location_type = GetTypeEnumToString(DBCommon.StorageType.DepositSafeBox);
                }
            }

            if (cashAndValuables.MortgageHolder != null && !string.IsNullOrEmpty(cashAndValuables.MortgageHolder.Id))
            {
                cashArt.mortgageeId = cashAndValuables.MortgageHolder.Id; // set from view

                ConvertToMortgagee(cashAndValuables.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Fills a professional equipment entry the same way as ConvertToCashJewelry, with the
        /// ProfessionalEquipment type code.
        /// </summary>
        public void ConvertToCashProfessional(ValuableProperty cashAndValuables, IList<Contact> contacts, CashProfessional cashProfessional)
        {
            cashProfessional.name = "Профессиональное имущество";
            if (!string.IsNullOrEmpty(cashAndValuables.Name))
            {
                cashProfessional.name = cashAndValuables.Name; // set from view
            }

            if (cashAndValuables.Amount > 0)
            {
                cashProfessional.cost_sum = cashAndValuables.Amount.ToString(); // set from view
            }

            cashProfessional.type = (DBCommon.ValuablePropertyItemType.ProfessionalEquipment.GetHashCode() + 1).ToString(); // set from view

            if (!string.IsNullOrEmpty(cashAndValuables.StorageType))
            {
                // Storage handling matches the jewelry case: exact "Address" merges the storage
                // address, any other non-empty value means a deposit safe box.
                if (cashAndValuables.StorageType == DBCommon.StorageType.Address.ToString())
                {
                    cashProfessional.location_type = GetTypeEnumToString(DBCommon.StorageType.Address);

                    ConvertAddress(cashAndValuables.StorageAddress, cashProfessional.address); // try to convert address
                }
                else
                {
                    cashProfessional.location_type = GetTypeEnumToString(DBCommon.StorageType.DepositSafeBox);
                }
            }

            if (cashAndValuables.MortgageHolder != null && !string.IsNullOrEmpty(cashAndValuables.MortgageHolder.Id))
            {
                cashProfessional.mortgageeId = cashAndValuables.MortgageHolder.Id; // set from view

                ConvertToMortgagee(cashAndValuables.MortgageHolder, contacts);
            }
        }

        /// <summary>
        /// Fills an entry for other valuables the same way as ConvertToCashJewelry, with the Other
        /// type code.
        /// </summary>
        public void ConvertToCashOther(ValuableProperty cashAndValuables, IList<Contact> contacts, CashOther cashOther)
        {
            cashOther.name = "Иное ценное имущество";
            if (!string.IsNullOrEmpty(cashAndValuables.Name))
            {
                cashOther.name = cashAndValuables.Name; // set from view
            }

            if (cashAndValuables.Amount > 0)
            {
                cashOther.cost_sum = cashAndValuables.Amount.ToString(); // set from view
            }

            cashOther.type = (DBCommon.ValuablePropertyItemType.Other.GetHashCode() + 1).ToString(); // set from view

            if (!string.IsNullOrEmpty(cashAndValuables.StorageType))
            {
                // Exact "Address" merges the storage address; any other non-empty value means a
                // deposit safe box.
                if (cashAndValuables.StorageType == DBCommon.StorageType.Address.ToString())
                {
                    cashOther.location_type = GetTypeEnumToString(DBCommon.StorageType.Address);

                    ConvertAddress(cashAndValuables.StorageAddress, cashOther.address); // try to convert address
                }
                else
                {
                    cashOther.location_type = GetTypeEnumToString(DBCommon.StorageType.DepositSafeBox);
                }
            }

            if (cashAndValuables.MortgageHolder != null && !string.IsNullOrEmpty(cashAndValuables.MortgageHolder.Id))
            {
                cashOther.mortgageeId = cashAndValuables.MortgageHolder.Id; // set from view

                ConvertToMortgagee(cashAndValuables.MortgageHolder, contacts);
            }
        }
        #endregion
        #region ConvertToMortgagee
        /// <summary>
        /// Builds a contact from a mortgage holder and appends it to the shared list unless an
        /// equal id and type_contact pair is present. All callers pass only holders with a
        /// non-empty Id, and the item keeps that Id as mortgageeId to find this contact.
        /// </summary>
        public void ConvertToMortgagee(MortgageHolderType mortgageHolder, IList<Contact> contactMortgagee) // helps convert mortgagee to contact
        {
            Contact contact = new Contact();
            if (!string.IsNullOrEmpty(mortgageHolder.Id))
            {
                contact.id = mortgageHolder.Id; // set from view
            }

            if (!string.IsNullOrEmpty(mortgageHolder.Name))
            {
                contact.name = mortgageHolder.Name; // set from view
            }

            if (!string.IsNullOrEmpty(mortgageHolder.INN))
            {
                contact.inn = mortgageHolder.INN; // set from view
            }    
            
            if (mortgageHolder.Address != null)
            {
                // Writes into the address object the Contact constructor provides, where the
                // creditor and debtor converters attach a new Address instead.
                ConvertAddress(mortgageHolder.Address, contact.address); // try to convert address
            }

            if (!string.IsNullOrEmpty(mortgageHolder.Contract))
            {
                contact.agreement = mortgageHolder.Contract; // set from view
            }
            
            // The type is copied as given, without the lower-casing applied to creditor and debtor
            // types. An empty string passes this null check and is copied too.
            if (mortgageHolder.Type != null)
            {
                contact.type = mortgageHolder.Type; // set from view
            }

            // type_contact is left as constructed, the same state as creditor contacts. A holder
            // whose id matches an earlier creditor is therefore not added again, and the item's
            // mortgageeId then refers to that creditor contact. A debtor with the same id has
            // type_contact "debtor" and does not block the holder.
            if (contactMortgagee.Where(x => x.id == contact.id && x.type_contact == contact.type_contact).ToList().Count == 0)
            {
                contactMortgagee.Add(contact); // adding current contact to bankrot, in order to make sure we haven't contact list before we add it for duplication cases
            }
        }
        #endregion

        #endregion
        /// <summary>
        /// helps get type enum and parse it to string
        /// </summary>
        /// <param name="typeItem"></param>
        public string GetTypeEnumToString(Enum typeItem) // helps to get a type from enums and convert it to string
        {
            // Convert.ToInt32 returns the enum member's underlying numeric value, not its name.
            // Example: a member declared as 3 yields "3". An enum backed by a type whose value
            // does not fit in an int throws OverflowException.
            return Convert.ToInt32(typeItem).ToString();
        }
    }
}
