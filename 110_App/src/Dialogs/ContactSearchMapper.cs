/*
 * Turns rows of a bank contact collection into ContactSearchResult objects and serializes a whole
 * collection to a JSON string. MapToSearchResult builds the address strings, bank requisites and a
 * short display title from one row, and picks its branches by the row's structured flag, its type
 * and its petitioner status. SerializeResults applies it to every contact.
 */
namespace Dialogs
{
    using System.Linq;
    using AmaCore;
    using App.Data4;
    using CreditorRegistry;
    using Newtonsoft.Json;
    using OBVEVO.Domain.Search;

    /// <summary>
    /// Конвертация контактов.
    /// </summary>
    public static class ContactSearchMapper
    {
        /// <summary>
        /// Конвертация контакта в <see cref="ContactSearchResult"/>.
        /// </summary>
        /// <param name="contact">Сконвертируемый <see langword="object"/>.</param>
        /// <returns>Сконвертированная форма.</returns>
        public static ContactSearchResult MapToSearchResult(BankContactCollection.ContactRow contact)
        {
            // The actual address is built from the f-prefixed columns and the shared region
            // column, while the correspondence address uses the p-prefixed ones.
            string addressF = TextUtils.JoinParts(contact.fAddress, contact.region, contact.fCity, contact.fAddressRf, TextUtils.JoinMode.Standard);
            string addressP = TextUtils.JoinParts(contact.pAddress, contact.pRegion, contact.pCity, contact.pAddressRf, TextUtils.JoinMode.Standard);
            BankRequisites bank;
            // The isStructured flag picks the bank shape. A structured record copies name, branch,
            // BIK, correspondent account and account into separate fields; otherwise only the
            // free-text value is carried.
            if (contact.isStructured)
            {
                bank = new BankStructured
                {
                    Bank = new Bank
                    {
                        Name = contact.bankName,
                        BranchName = contact.bankBranch,
                        BIK = contact.bankBIK,
                        CorrespondentAccount = contact.bankLoro,
                    },
                    Account = contact.bankLocalAccount,
                };
            }
            else
            {
                bank = new BankNonStructured
                {
                    Text = contact.bankNonStructured,
                };
            }

            string shortTitle = string.Empty;
            // A contact counts as a person only when its type GUID equals the one for
            // CreditorGroup.Person2. This same flag later sets ContactType to FL, and every other
            // type becomes UL.
            bool isPerson = contact.type == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            if (isPerson)
            {
                shortTitle = TextUtils.FormatPersonName(contact.surname, contact.fathersname, contact.name);
            }
            else
            {
                // For non-persons, petitioners show their full name and all others show their
                // short name.
                if (!contact.IsPetitioner())
                {
                    shortTitle = contact.shortname;
                }
                else
                {
                    shortTitle = contact.name;
                }
            }

            // ShortTitle and ShortName both receive the same computed short title, and Title
            // always holds the raw name column.
            return new ContactSearchResult
            {
                ShortTitle = shortTitle,
                Title = contact.name,
                ShortName = shortTitle,
                FirstName = contact.surname,
                LastName = contact.name,
                MiddleName = contact.fathersname,
                Director = contact.director,
                INN = contact.inn,
                OGRN = contact.ogrn,
                City = contact.fCity,
                AddressF = addressF,
                СorrespondenceAddress = addressP,
                Bank = bank,
                Id = (System.Guid?)contact.id,
                Region = contact.region,
                Phone = contact.phone,
                PassportSeries = contact.passportSerial,
                PassportNumber = contact.passportNumber,
                PassportGiven = contact.passportGiven,
                ContactType = isPerson ? EPersonTypes.FL.ToString() : EPersonTypes.UL.ToString(),
            };
        }

        /// <summary>
        /// Конвертация контактов в <see langword="string"/>.
        /// </summary>
        /// <param name="contacts">Сконвертируемые контакты.</param>
        /// <returns>Строковый JSON.</returns>
        public static string SerializeResults(BankContactCollection contacts)
        {
            // Select is lazy, so each row is mapped while JsonConvert enumerates the sequence. The
            // output is a JSON array, and an empty collection gives an empty array.
            return JsonConvert.SerializeObject(contacts.Contacts.Select(MapToSearchResult));
        }
    }
}
