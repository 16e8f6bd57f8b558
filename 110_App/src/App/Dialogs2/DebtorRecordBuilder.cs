/*
 * Turns a court debtor's data into a one-row contact collection and saves it through
 * AddressRepository within the caller's transaction. SaveDebtor passes BuildRecord's result
 * straight to AddressRepository.SaveChanges. BuildRecord fills the row from the debtor's name
 * parts, sex and address, plus a note that includes the asset kind found for the user.
 * FormatStreetAddress joins the street-level address parts into one string.
 */
using System;
using System.Data;
using System.Text;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Debtor;
using Constants = GARTARO.Domain.Constants;

namespace App.Dialogs2
{
    internal class DebtorRecordBuilder
    {
        public static void SaveDebtor(CourtDebtorInfo debtor, Guid userId, 
            IDbTransaction transaction)
        {
            AddressRepository.SaveChanges(BuildRecord(debtor, userId, transaction), transaction);
        }

        public static BankContactCollection BuildRecord(CourtDebtorInfo debtor, Guid userId,
    IDbTransaction transaction)
        {
            BankContactCollection contacts = new BankContactCollection();
            BankContactCollection.ContactRow row = contacts.A.aD();
            row.A = System.Guid.NewGuid();
            row.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            row.h = debtor.FullName;
            // Empty name parts are replaced with Constants.Empty, so a null last, first or middle
            // name is not copied into the row.
            row.b = string.IsNullOrEmpty(debtor.LastName) ? Constants.Empty : debtor.LastName;
            row.B = string.IsNullOrEmpty(debtor.FirstName) ? Constants.Empty : debtor.FirstName;
            row.C = string.IsNullOrEmpty(debtor.MiddleName) ? Constants.Empty : debtor.MiddleName;
            row.c = debtor.Sex;
            row.S = debtor.Address.PostIndex;
            row.s = debtor.Address.Subject;
            row.T = debtor.Address.City;
            row.X = FormatStreetAddress(debtor.Address);
            string formatString = "Должник [{0}] загружен в системе sau от организации [{1}]";
            // The note combines the debtor's full name with the asset-kind name looked up for
            // userId inside the given transaction.
            row.e = string.Format(formatString, debtor.FullName, RecordHelper.GetAssetKindName(RecordHelper.FindAssetType(userId, transaction)));
            contacts.A.A(row);
            return contacts;
        }

        private static string FormatStreetAddress(Address address)
        {
            StringBuilder builder = new StringBuilder();
            // The street comes first with no prefix. Each later part that is non-empty is prefixed
            // with StringTable.LocalText487(), and empty parts add nothing.
            builder.Append(string.IsNullOrEmpty(address.Street) ? Constants.Empty : address.Street);
            builder.Append(string.IsNullOrEmpty(address.House) ? Constants.Empty : StringTable.LocalText487() + address.House);
            builder.Append(string.IsNullOrEmpty(address.Building) ? Constants.Empty : StringTable.LocalText487() + address.Building);
            builder.Append(string.IsNullOrEmpty(address.Housing) ? Constants.Empty : StringTable.LocalText487() + address.Housing);
            builder.Append(string.IsNullOrEmpty(address.Office) ? Constants.Empty : StringTable.LocalText487() + address.Office);
            // Trim(',') removes comma characters only at the two ends of the joined string; commas
            // inside it, and spaces, are kept.
            return builder.ToString().Trim(',');
        }
    }
}
