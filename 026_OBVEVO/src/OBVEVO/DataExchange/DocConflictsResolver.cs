/*
 * Makes court document file paths unique by renaming clashing documents in place through
 * DocRenamer.MarkFileAsDuplicate, so the caller's CourtDocInfo objects are changed. The dictionary
 * methods do the renaming and the array methods return the resulting values. With two lists, only
 * the first list's documents are renamed and returned, and they are moved off every path the
 * second list uses.
 */
#region using

using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain;

#endregion

namespace OBVEVO.DataExchange
{
    public class DocConflictsResolver
    {
        public static Dictionary<string, CourtDocInfo> GetDictionaryByFilePath(IEnumerable<CourtDocInfo> docsList)
        {
            var dic = new Dictionary<string, CourtDocInfo>();
            if (docsList != null)
            {
                foreach (CourtDocInfo docInfo in docsList)
                {
                    // Each later duplicate is renamed until its path is free: three docs at
                    // "a.pdf" end as "a.pdf", "a (1).pdf" and "a (2).pdf".
                    while (dic.ContainsKey(docInfo.FilePath))
                        docInfo.FilePath = DocRenamer.MarkFileAsDuplicate(docInfo.FilePath);
                    
                    dic.Add(docInfo.FilePath, docInfo);
                }
            }

            return dic;
        }

        public static Dictionary<string, CourtDocInfo> GetDictionaryByFilePath(IEnumerable<CourtDocInfo> docsList1, IEnumerable<CourtDocInfo> docsList2)
        {
            var dic1 = GetDictionaryByFilePath(docsList1);
            var dic2 = GetDictionaryByFilePath(docsList2);
            var usedPaths = new HashSet<string>();
            foreach (CourtDocInfo doc in dic1.Values)
            {
                string newFilePath = doc.FilePath;

                // The outer loop rechecks the second list after each rename. The inner loop also
                // skips the first list's keys and any names already assigned. With dic2 holding
                // "a.pdf" and "a (1).pdf", a first-list "a.pdf" becomes "a (2).pdf".
                while (dic2.ContainsKey(newFilePath))
                {
                    do
                    {
                        newFilePath = DocRenamer.MarkFileAsDuplicate(newFilePath);

                    } while (dic1.ContainsKey(newFilePath) || usedPaths.Contains(newFilePath));
                }

                doc.FilePath = newFilePath;
                // Records each assigned name so that a later rename in the inner loop does not
                // reuse it.
                usedPaths.Add(newFilePath);
            }

            return dic1;
        }

        public static IEnumerable<CourtDocInfo> GetArrayWithNoDuplicateFilePath(IEnumerable<CourtDocInfo> docsList)
        {
            var dic = GetDictionaryByFilePath(docsList);
            return dic.Values;
        }

        public static IEnumerable<CourtDocInfo> GetArrayWithNoDuplicateFilePath(IEnumerable<CourtDocInfo> docsList1, IEnumerable<CourtDocInfo> docsList2)
        {
            var dic = GetDictionaryByFilePath(docsList1, docsList2);
            return dic.Values;
        }

        #region Obsolete

        static IEnumerable<CourtDocInfo> CorrectFilePaths(IEnumerable<CourtDocInfo> docsList)
        {
            return docsList.Select(d =>
                {
                    d.FilePath = DocRenamer.RenameToNotDuplicate(d.FilePath);
                    return d;
                });

        }

        #endregion

    }
}
