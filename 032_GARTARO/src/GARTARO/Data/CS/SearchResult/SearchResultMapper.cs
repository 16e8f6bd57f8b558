/*
 * Turns contact rows of a ContactDS dataset into ContactSearchResult objects and serializes a
 * whole Contact table to a JSON array. For each row it builds the main and correspondence
 * addresses and the bank requisites, in structured or free-text form. It also builds a short
 * display name whose source depends on whether the contact is a person.
 */
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Domain.Search;
using System;
using System.Linq;


namespace GARTARO.Data.CS.SearchResult
{
    public static class SearchResultMapper
    {
        public static ContactSearchResult ConstructContactModel(ContactDS.ContactRow contactRow)
        {
            // Main address from post_index, region1, city and a_address.
            string address = StringUtils.Address(
                contactRow.post_index,
                contactRow.region1,
                contactRow.city,
                contactRow.a_address
            );
            // Correspondence address from the second set of columns (post_index2, region2, city2,
            // a_address2).
            string correspondenceAddress = StringUtils.Address(
                contactRow.post_index2,
                contactRow.region2,
                contactRow.city2,
                contactRow.a_address2
            );

            BankRequisites bankRequisites;
            // bank_is_structured chooses between separate bank fields plus an account number and a
            // single free-text requisites string.
            if (contactRow.bank_is_structured)
                bankRequisites = new BankStructured
                {
                    Bank = new Bank
                    {
                        Name = contactRow.bank_name,
                        BranchName = contactRow.bank_branch_name,
                        BIK = contactRow.bank_bik,
                        CorrespondentAccount = contactRow.bank_korrschet
                    },
                    Account = contactRow.bank_schet
                };
            else
                bankRequisites = new BankNonStructured
                {
                    Text = contactRow.bank_requisites
                };

            string shortName = String.Empty;

            // A contact is a person only when its type id equals the Person guid from DBCommon.
            // Every other type is reported as "company".
            bool contactIsPerson = contactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person);
            // Short name rule: a person gets a full name built from first, middle and last name.
            // Any other contact gets the shortname column when it isn't null, and the lastname
            // column otherwise.
            if (contactIsPerson)
            {
                shortName = StringUtils.FullName(contactRow.firstname, contactRow.middlename, contactRow.lastname);
            }
            else if (!contactRow.IsshortnameNull())
            {
                shortName = contactRow.shortname;
            }
            else
            {
                shortName = contactRow.lastname;
            }
            

            // ShortTitle and ShortName both receive the same computed short name, while Title
            // always takes the raw lastname column.
            return new ContactSearchResult
            {
                ShortTitle = shortName,
                Title = contactRow.lastname,
                ShortName = shortName,
                FirstName = contactRow.firstname,
                LastName = contactRow.lastname,
                MiddleName = contactRow.middlename,
                Director = contactRow.director,
                INN = contactRow.inn,
                OGRN = contactRow.ogrn,
                City = contactRow.city,
                AddressF = address,
                СorrespondenceAddress = correspondenceAddress,
                Bank = bankRequisites,
                Id = contactRow.contact_id,
                Region = contactRow.region1,
                Phone = contactRow.phone,
                PassportSeries = contactRow.passport_series,
                PassportNumber = contactRow.passport_number,
                PassportGiven = contactRow.passport_given,
                ContactType = contactIsPerson ? "person" : "company"
            };
        }
        /// <summary>
        /// Select is lazy, so rows are mapped while the serializer enumerates them. An empty table
        /// serializes to "[]".
        /// </summary>
        public static string GetJsonResults(ContactDS ds)
        {
            return JsonConvert.SerializeObject(
                ds.Contact.Select(ConstructContactModel)
            );
        }
    }
}
