/*
 * Turns one record of a data reader into a flat creditor row for the Excel export. The reader
 * constructor walks every column of the current record and matches it by column name. It stores
 * scalar values directly, and collects name parts, bank fields and two addresses into local
 * holders. Only after the loop are the display name, bank text and both address lines composed, so
 * the columns may come in any order. GetExcelRow then lays the stored values out as one object
 * array in the export's column order.
 */
using OBVEVO.Common;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Bank;
using System;
using System.Data;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.Creditor
{
    /// <summary>
    /// Only the reader constructor derives Name, BankDetails and the two address strings; a row
    /// built with the empty constructor carries only what callers assign to its properties.
    /// </summary>
    public class CreditorRowExcelModel : IExportExcelRow
    {
        public Guid ContactId { get; set; }
        public string Name { get; set; }
        public bool IsPhysical { get; set; }
        public string Number { get; set; }
        public DateTime DateIn { get; set; }
        public string INN { get; set; }
        public string OGRN { get; set; }
        public DateTime Birthday { get; set; }
        public string PassportSeries { get; set; }
        public string PassportNumber { get; set; }
        public DateTime PassportDate { get; set; }
        public string PassportIssuer { get; set; }
        public string BankDetails { get; set; }
        public string RegistrationAddres { get; set; }
        public string MailAddres { get; set; }
        public string Phone { get; set; }
        public string Email { get; set; }
        public string Director { get; set; }

        public CreditorRowExcelModel() { }

        /// <summary>
        /// The creditors' table fills the sheet itself (its TableFilling), with the running number
        /// and the texts it composes; here the row's own values stand in the columns' order.
        /// </summary>
        public object[] GetExcelRow()
        {
            // String concatenation treats null as empty, so a row with no passport data gives a
            // single space in that cell, and the same holds for phone plus email. Dates that were
            // never read come out as DateTime.MinValue.
            return new object[] { null, Name, Number, DateIn, INN, OGRN, Birthday, PassportSeries + " " + PassportNumber, BankDetails, RegistrationAddres, MailAddres, Phone + " " + Email, Director };
        }

        public CreditorRowExcelModel(IDataReader reader)
        {
            // Name parts start empty rather than null, so the name is composed from empty text
            // when a column is missing or null.
            string FirstName = "";
            string LastName = "";
            string MiddleName = "";
            // Stays false when the structured flag column is absent or null, which sends the bank
            // text to the unstructured requisites.
            bool isStructured = false;
            // Bank and address fields are gathered into these holders during the loop and turned
            // into strings only after it, because their columns can appear in any order.
            BankDetailsInfo bankDetails = new BankDetailsInfo();
            Address registraionAddress = new Address();
            Address mailAdress = new Address();

            
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // Null columns are skipped before any typed getter runs, so the matching property
                // keeps its default (null, false or DateTime.MinValue); column names not listed
                // below are ignored.
                if (reader.IsDBNull(i)) continue;

                switch (reader.GetName(i))
                {
                    case "contact_id":
                        ContactId = reader.GetGuid(i);
                        break;
                    case "type_id":
                        // IsPhysical is true only when type_id equals this fixed GUID; any other
                        // value, or a null type_id, leaves it false.
                        IsPhysical = reader.GetGuid(i).Equals(Guid.Parse("00000001-0000-0000-0000-000000000000"));
                        break;
                    case "firstname":
                        FirstName = reader.GetString(i);
                        break;
                    case "lastname":
                        LastName = reader.GetString(i);
                        break;
                    case "middlename":
                        MiddleName = reader.GetString(i);
                        break;
                    case "creditor_no":
                        // creditor_no is read as a 32-bit integer and kept as text, so 17 becomes
                        // 17 as a string.
                        Number = reader.GetInt32(i).ToString();
                        break;
                    case "date_in":
                        DateIn = reader.GetDateTime(i);
                        break;
                    case "inn":
                        INN = reader.GetString(i);
                        break;
                    case "ogrn":
                        OGRN = reader.GetString(i);
                        break;
                    case "date_birth":
                        Birthday = reader.GetDateTime(i);
                        break;
                    case "passport_series":
                        PassportSeries = reader.GetString(i);
                        break;
                    case "passport_number":
                        PassportNumber = reader.GetString(i);
                        break;
                    case "passport_date":
                        PassportDate = reader.GetDateTime(i);
                        break;
                    case "passport_given":
                        PassportIssuer = reader.GetString(i);
                        break;
                    case "creditor_bank_is_structured":
                        isStructured = reader.GetBoolean(i);
                        break;
                    case "creditor_bank_requisites":
                        bankDetails.UnstructuredDetails = reader.GetString(i);
                        break;
                    case "creditor_bank_branch_name":
                        bankDetails.Branch = reader.GetString(i);
                        break;
                    case "creditor_bank_name":
                        bankDetails.Name = reader.GetString(i);
                        break;
                    case "creditor_bank_bik":
                        bankDetails.BIK = reader.GetString(i);
                        break;
                    case "creditor_bank_korrschet":
                        bankDetails.CorrespondentAccount = reader.GetString(i);
                        break;
                    case "creditor_bank_schet":
                        bankDetails.PaymentAccount = reader.GetString(i);
                        break;
                    // Columns without a suffix fill the registration address; the ones ending in 2
                    // fill the mail address.
                    case "post_index":
                        registraionAddress.PostIndex = reader.GetString(i);
                        break;
                    case "region1":
                        registraionAddress.Subject = reader.GetString(i);
                        break;
                    case "city":
                        registraionAddress.City = reader.GetString(i);
                        break;
                    case "a_address":
                        registraionAddress.Street = reader.GetString(i);
                        break;
                    case "post_index2":
                        mailAdress.PostIndex = reader.GetString(i);
                        break;
                    case "region2":
                        mailAdress.Subject = reader.GetString(i);
                        break;
                    case "city2":
                        mailAdress.City = reader.GetString(i);
                        break;
                    case "a_address2":
                        mailAdress.Street = reader.GetString(i);
                        break;
                    case "phone":
                        Phone = reader.GetString(i);
                        break;
                    case "email":
                        Email = reader.GetString(i);
                        break;
                    case "director":
                        Director = reader.GetString(i);
                        break;
                }
            }
            
            // A physical person's name is built from all three parts. For anyone else the whole
            // name is taken from the lastname column, and firstname and middlename are dropped.
            Name = IsPhysical ? StringUtils.FullName(FirstName, MiddleName, LastName) : LastName;
            // With the structured flag set, the bank text comes from the collected fields via
            // BankDetailsInfo.ToString. Otherwise it is the raw requisites text, which stays null
            // when that column was missing or null.
            BankDetails = isStructured ? bankDetails.ToString() : bankDetails.UnstructuredDetails;
            // Both addresses use the same short one-line form, built from postal index, region,
            // city and street in that order.
            RegistrationAddres = StringUtils.Address(registraionAddress.PostIndex, registraionAddress.Subject, registraionAddress.City, registraionAddress.Street, StringUtils.AddressForm.ShortLine);
            MailAddres = StringUtils.Address(mailAdress.PostIndex, mailAdress.Subject, mailAdress.City, mailAdress.Street, StringUtils.AddressForm.ShortLine);
        }
    }
}
