/*
 * Makes court document file paths unique by renaming clashes with DocRenamer.MarkFileAsDuplicate
 * and indexing documents by their final path. The two-list form first does this within each list,
 * then renames first-list entries away from every second-list path and returns only first-list
 * documents. Renames are written to each CourtDocInfo.FilePath, so the caller's objects change.
 */
using GARTARO.Domain;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.CaseBook
{
    public class DocConflictsResolver
    {
        public static Dictionary<string, CourtDocInfo> GetDictionaryByFilePath(IEnumerable<CourtDocInfo> docsList)
        {
            var dictionary = new Dictionary<string, CourtDocInfo>();
            if (docsList != null)
            {
                foreach (var docInfo in docsList)
                {
                    // Keeps marking until the name is free: with doc.pdf and doc (1).pdf taken, a
                    // third doc.pdf becomes doc (2).pdf. A null FilePath cannot be a key and makes
                    // ContainsKey throw.
                    while (dictionary.ContainsKey(docInfo.FilePath))
                    {
                        docInfo.FilePath = DocRenamer.MarkFileAsDuplicate(docInfo.FilePath);
                    }
                    dictionary.Add(docInfo.FilePath, docInfo);
                }
            }
            return dictionary;
        }
        public static Dictionary<string, CourtDocInfo> GetDictionaryByFilePath(IEnumerable<CourtDocInfo> docsList1, IEnumerable<CourtDocInfo> docsList2)
        {
            var dict1 = GetDictionaryByFilePath(docsList1);
            var dict2 = GetDictionaryByFilePath(docsList2);
            var usedPaths = new HashSet<string>();

            foreach (var value in dict1.Values)
            {   
                var filePath = value.FilePath;
                // The inner loop also skips names that are dict1 keys or already given to earlier
                // entries; the outer loop then rechecks the new name against dict2.
                while (dict2.ContainsKey(filePath))
                {
                    do
                    {
                        filePath = DocRenamer.MarkFileAsDuplicate(filePath);
                    } while (dict1.ContainsKey(filePath) || usedPaths.Contains(filePath));
                }
                // dict1 stays keyed by the path before this rename; only the document's FilePath
                // holds the new one.
                value.FilePath = filePath;
                usedPaths.Add(filePath);
            }
            return dict1;
        }
        public static IEnumerable<CourtDocInfo> GetArrayWithNoDuplicateFilePath(IEnumerable<CourtDocInfo> docsList)
        {
            var dictionary = GetDictionaryByFilePath(docsList);
            return dictionary.Values;
        }
        public static IEnumerable<CourtDocInfo> GetArrayWithNoDuplicateFilePath(IEnumerable<CourtDocInfo> docsList1, IEnumerable<CourtDocInfo> docsList2)
        {
            var dictionary = GetDictionaryByFilePath(docsList1, docsList2);
            return dictionary.Values;
        }

        private static IEnumerable<CourtDocInfo> GetDocumentsWithUniqueFilePath(IEnumerable<CourtDocInfo> docs)
        {
            // Select is lazy, so paths change only when the result is enumerated, and again on
            // each enumeration.
            return docs.Select
                (
                delegate(CourtDocInfo courtDocInfo)
                {
                    courtDocInfo.FilePath = DocRenamer.RenameToNotDuplicate(courtDocInfo.FilePath);
                    return courtDocInfo;
                }
                );
        }
    }
}
