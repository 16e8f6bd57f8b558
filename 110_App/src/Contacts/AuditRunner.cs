/*
 * Copies a person's act1986license rows that are not deleted and not sys to a new person. It reads
 * the matching ids first, then inserts one copy per id through a single AuditWriter.
 */
using System;
using System.Data;
using JetBrains.Annotations;

namespace Contacts
{
    public class AuditRunner
    {
        public static void ProcessRecords
            (Guid oldPersonId, Guid newPersonId, 
             [NotNull] IDbConnection connection, 
             [CanBeNull] IDbTransaction transaction = null)

        {
            // The writer is reused across the loop, so its cached insert text is built only once
            // per call.
            var writer = new AuditWriter();

            var recordIds = writer.GetRecordIds(oldPersonId, connection, transaction);

            foreach (var recordId in recordIds)
            {
            
                writer.InsertRecord(recordId, newPersonId, connection, transaction);
            }
        }
    }
}
