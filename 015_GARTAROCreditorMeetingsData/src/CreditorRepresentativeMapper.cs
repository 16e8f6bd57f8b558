/*
 * Converts between AssemblyRepresentativeRow data rows and CreditorRepresentative objects in both
 * directions. Reading turns database nulls into Guid.Empty or fixed placeholder text, and writing
 * turns those values back into nulls. For that reason both Map overloads must keep identical
 * placeholder strings.
 */
using OBVEVO.Domain.CreditorMeetings;
using System;

namespace GARTARO.CreditorMeetings.Data
{
    static class CreditorRepresentativeMapper
    {
        public static CreditorRepresentative Map(this DataSet.CreditorRepresentativeDS.AssemblyRepresentativeRow row)
        {
            // Each nullable column is checked before it is read because typed DataSet accessors
            // throw on a null cell. An empty document or name also gets the placeholder, so an
            // empty string read here is later written back as null rather than as an empty string.
            return new CreditorRepresentative
                       {
                           Id = row.repr_id,
                           ManProcId = row.manproc_id,
                           DebtorId = row.Isdebtor_idNull() ? Guid.Empty : row.debtor_id,
                           CreditorContactId = row.Iscreditor_contact_idNull() ? Guid.Empty : row.creditor_contact_id,
                           Document = row.IsdocumentNull() || string.IsNullOrEmpty(row.document) ? "Реквизиты документа не указаны" : row.document,
                           FullName = row.IsnameNull() || string.IsNullOrEmpty(row.name) ? "ФИО представителя не указано" : row.name,
                           Status = row.status
                       };
        }

        /// <summary>
        /// Copies every field back onto the row. Guid.Empty and placeholder text are turned back
        /// into null, so reading a row and writing it back keeps its nulls.
        /// </summary>
        public static void Map(this DataSet.CreditorRepresentativeDS.AssemblyRepresentativeRow row, CreditorRepresentative cr)
        {
            row.repr_id = cr.Id;
            row.manproc_id = cr.ManProcId;
            if (cr.DebtorId == Guid.Empty) row.Setdebtor_idNull(); else row.debtor_id = cr.DebtorId;
            if (cr.CreditorContactId == Guid.Empty) row.Setcreditor_contact_idNull(); else row.creditor_contact_id = cr.CreditorContactId;
            if (cr.FullName == null || cr.FullName == "ФИО представителя не указано") row.SetnameNull(); else row.name = cr.FullName;
            if (cr.Document == null || cr.Document == "Реквизиты документа не указаны") row.SetdocumentNull(); else row.document = cr.Document;
            row.status = cr.Status;
        }
    }
}
