/*
 * Converts between rows of the typed CreditorDataSet representative table and
 * CreditorRepresentative objects in both directions: ToRepresentative serves the adapter's read
 * methods and WriteToRow serves its Insert.
 */
using App.Resources;
using Reports;
using OBVEVO.Domain.CreditorMeetings;

namespace App.ClaimQueries {
    internal static class RepresentativeMapper {
        /// <summary>
        /// Null guid columns become Guid.Empty, and a null or empty Document or FullName is
        /// replaced with a fixed StringTable text, so callers never receive null for these four
        /// fields.
        /// </summary>
        public static CreditorRepresentative ToRepresentative(this CreditorDataSet.CreditorRepresentativeRow row) {
            return new CreditorRepresentative() {
                Id = row.Id,
                ManProcId = row.ManProcId,
                DebtorId = row.IsDebtorIdNull() ? System.Guid.Empty : row.DebtorId,
                CreditorContactId = row.IsCreditorContactIdNull() ? System.Guid.Empty : row.CreditorContactId,
                Document = row.IsDocumentNull() || string.IsNullOrEmpty(row.Document) ? StringTable.bju() : row.Document,
                FullName = row.IsFullNameNull() || string.IsNullOrEmpty(row.FullName) ? StringTable.bjV() : row.FullName,
                Status = row.Status
            };
        }

        /// <summary>
        /// Copies all seven fields as they are, with none of the defaults that ToRepresentative
        /// applies being reversed.
        /// </summary>
        public static void WriteToRow(this CreditorDataSet.CreditorRepresentativeRow row, CreditorRepresentative value) {
            row.Id = value.Id;
            row.ManProcId = value.ManProcId;
            row.DebtorId = value.DebtorId;
            row.CreditorContactId = value.CreditorContactId;
            row.FullName = value.FullName;
            row.Document = value.Document;
            row.Status = value.Status;
        }
    }
}
