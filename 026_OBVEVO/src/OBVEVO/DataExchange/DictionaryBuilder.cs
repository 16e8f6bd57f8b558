using GARTARO.Domain;
using System;
using System.Collections.Generic;

namespace OBVEVO.DataExchange
{
    /// <summary>
    /// Сервис по формированию словаря.
    /// </summary>
    public static class DictionaryBuilder
    {
        /// <summary>
        /// Построить словарь Document.AMALinkCourt => CourtDocInfo.
        /// </summary>
        /// <param name="courtDocInfos">Список документов картотеки.</param>
        /// <returns>Словарь по идентификатору документа картотеки.</returns>
        internal static Dictionary<Guid, CourtDocInfo> ByCaseBookDocId(IEnumerable<CourtDocInfo> courtDocInfos)
        {
            // When a document id repeats, the first document in input order is kept and later ones
            // are dropped, so Add never throws on a duplicate key.
            var courtDocInfoDict = new Dictionary<Guid, CourtDocInfo>();
            // A null input gives an empty dictionary rather than null, so callers can look up keys
            // without a null check.
            if (courtDocInfos != null)
            {
                foreach (var doc in courtDocInfos)
                {
                    if (!courtDocInfoDict.ContainsKey(doc.CaseBookDocId))
                    {
                        courtDocInfoDict.Add(doc.CaseBookDocId, doc);
                    }
                }
            }
            return courtDocInfoDict;
        }

        /// <summary>
        /// Построить словарь путь к файлу => CourtDocInfo.
        /// </summary>
        /// <param name="courtDocInfos">Список документов картотеки.</param>
        /// <returns>Словарь по имени файла картотеки.</returns>
        internal static Dictionary<string, CourtDocInfo> ByFilePath(IEnumerable<CourtDocInfo> courtDocInfos)
        {
            // How conflicting file paths are settled is decided by DocConflictsResolver, not here.
            return DocConflictsResolver.GetDictionaryByFilePath(courtDocInfos);
        }

        /// <summary>
        /// Построить словарь Document.AMALinkManProc => CourtCreditorClaim
        /// </summary>
        /// <param name="courtCreditorClaims">Список заявленных кредиторских треюований в суд.</param>
        /// <returns>Словарь по идентификатору документа картотеки.</returns>
        internal static Dictionary<Guid, List<CourtCreditorClaim>> ByCaseBookDocMan(IEnumerable<CourtCreditorClaim> courtCreditorClaims)
        {
            // Unlike ByCaseBookDocId, duplicates are kept: every claim is grouped under its
            // document id in input order. A null input gives an empty dictionary.
            if (courtCreditorClaims != null)
            {
                var result = new Dictionary<Guid, List<CourtCreditorClaim>>();
                foreach (var creditorClaim in courtCreditorClaims)
                {
                    if (!result.ContainsKey(creditorClaim.CasebookDocId))
                    {
                        result[creditorClaim.CasebookDocId] = new List<CourtCreditorClaim>();
                    }
                    result[creditorClaim.CasebookDocId].Add(creditorClaim);
                }
                return result;
            }
            return new Dictionary<Guid, List<CourtCreditorClaim>>();
        }
    }
}
