/*
 * Turns court debtor data into a new person contact and saves it. SaveDebtorContact passes the
 * dataset from BuildContact to ContactBO.UpdateAll on the caller's transaction. BuildContact looks
 * up the procedure type through that same transaction so the description can name the procedure.
 */
using System;


namespace App.DebtorContacts
{
  internal class ContactFactory
  {
    public static void SaveDebtorContact(OBVEVO.Domain.Debtor.CourtDebtorInfo debtorInfo, Guid procedureId, System.Data.IDbTransaction transaction)
    {
      OBVEVO.Data.BO.ContactBO.UpdateAll(BuildContact(debtorInfo, procedureId, transaction), transaction);
    }

    public static OBVEVO.Data.ContactDS BuildContact(OBVEVO.Domain.Debtor.CourtDebtorInfo debtorInfo, Guid procedureId, System.Data.IDbTransaction transaction)
    {
      OBVEVO.Data.ContactDS dataset = new OBVEVO.Data.ContactDS();
      var row = dataset.Contact.NewContactRow();
      row.contact_id = Guid.NewGuid();
      row.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Person);
      row.ContactFullName = debtorInfo.FullName;
      // Null or empty name parts are stored as empty strings.
      row.lastname = string.IsNullOrEmpty(debtorInfo.LastName) ? "" : debtorInfo.LastName;
      row.firstname = string.IsNullOrEmpty(debtorInfo.FirstName) ? "" : debtorInfo.FirstName;
      row.middlename = string.IsNullOrEmpty(debtorInfo.MiddleName) ? "" : debtorInfo.MiddleName;
      row.sex = debtorInfo.Sex;
      row.post_index2 = debtorInfo.Address.PostIndex;
      row.region2 = debtorInfo.Address.Subject;
      row.city2 = debtorInfo.Address.City;
      row.a_address2 = FormatAddress(debtorInfo.Address);
      // The procedure must be readable through the given transaction, because its type is looked
      // up by id.
      row.description = string.Format("Контрагент создан при регистрации процедуры {0}, {1}", debtorInfo.FullName, OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(OBVEVO.Data.DBCommon.GetProcedureType(procedureId, transaction)));

      dataset.Contact.AddContactRow(row);

      return dataset;
    }

    /// <summary>
    /// Joins the non-empty parts with ", " and then trims commas from both ends, so an empty Street
    /// with House 5 gives " 5".
    /// </summary>
    private static string FormatAddress(OBVEVO.Domain.Address.Address address)
    {
      var builder = new System.Text.StringBuilder();
      builder.Append(string.IsNullOrEmpty(address.Street) ? "" : address.Street);
      builder.Append(string.IsNullOrEmpty(address.House) ? "" : ", " + address.House);
      builder.Append(string.IsNullOrEmpty(address.Building) ? "" : ", " + address.Building);
      builder.Append(string.IsNullOrEmpty(address.Housing) ? "" : ", " + address.Housing);
      builder.Append(string.IsNullOrEmpty(address.Office) ? "" : ", " + address.Office);
      return builder.ToString().Trim(new char[] { ',' });
    }
  }
}
