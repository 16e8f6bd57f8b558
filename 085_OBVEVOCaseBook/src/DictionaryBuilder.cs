/*
 * Builds lookup dictionaries from court document and creditor claim collections, and a null input
 * gives an empty dictionary. Documents are keyed by case book id or, through DocConflictsResolver,
 * by a file path made unique; claims are grouped into lists per case book document id.
 */
using GARTARO.Domain;
using System;
using System.Collections.Generic;

namespace OBVEVO.CaseBook
{
    public static class DictionaryBuilder
    {
        internal static Dictionary<Guid, CourtDocInfo> GetDocumentDictionary(IEnumerable<CourtDocInfo> courtDocs)
        {
            Dictionary<Guid, CourtDocInfo> documentDictionary = new Dictionary<Guid, CourtDocInfo>();
            if (courtDocs != null)
            {
                foreach (CourtDocInfo courtDocInfo in courtDocs)
                {
                    // The first document wins: a later one with the same CaseBookDocId is dropped
                    // without notice, so ids A, A, B give two entries.
                    if (!documentDictionary.ContainsKey(courtDocInfo.CaseBookDocId))
                    {
                        documentDictionary.Add(courtDocInfo.CaseBookDocId, courtDocInfo);
                    }
                }
            }
            return documentDictionary;
        }

        internal static Dictionary<string, CourtDocInfo> GetDocumentDictionaryWithNoDuplicateFileName(IEnumerable<CourtDocInfo> courtDocs)
        {
            // Colliding paths are renamed in place on the passed documents, so callers see the
            // changed FilePath values.
            return DocConflictsResolver.GetDictionaryByFilePath(courtDocs);
        }

        internal static Dictionary<Guid, List<CourtCreditorClaim>> GetClaimDictionary(IEnumerable<CourtCreditorClaim> claims)
        {
            if (claims != null)
            {
                Dictionary<Guid, List<CourtCreditorClaim>> dictionary = new Dictionary<Guid, List<CourtCreditorClaim>>();
                foreach (CourtCreditorClaim courtCreditorClaim in claims)
                {
                    // Claims sharing a document id go into one list, kept in input order.
                    if (!dictionary.ContainsKey(courtCreditorClaim.CasebookDocId))
                    {
                        dictionary[courtCreditorClaim.CasebookDocId] = new List<CourtCreditorClaim>();
                    }
                    dictionary[courtCreditorClaim.CasebookDocId].Add(courtCreditorClaim);
                }
                return dictionary;
            }
            return new Dictionary<Guid, List<CourtCreditorClaim>>();
        }
    }
}
