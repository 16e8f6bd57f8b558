/*
 * Converts stored scan paths between relative form and full paths under a given folder. AddFMPath
 * joins the folder to each non-empty relative path and leaves rooted ones alone. RemoveFMPath
 * strips the folder and separator from rooted paths that start with it. Both list overloads do
 * nothing for a null or empty list.
 */
using OBVEVO.Domain.DocumentScans;
using System;
using System.Linq;

namespace GARTARO.FileStore.Core
{
    internal static class FMPathConverter
    {
        public static void AddFMPath(DocumentScanList docList, string fmPath)
        {
            if (docList == null || docList.DocumentsList == null || !docList.DocumentsList.Any())
                return;

            foreach (var doc in docList.DocumentsList)
                AddFMPath(doc, fmPath);
        }

        /// <summary>
        /// For example, "a.pdf" with "C:\F" becomes "C:\F\a.pdf"; an empty or rooted path is not
        /// touched.
        /// </summary>
        public static void AddFMPath(DocumentScan doc, string fmPath)
        {
            if (string.IsNullOrEmpty(doc.FilePath))
                return;

			if (System.IO.Path.IsPathRooted(doc.FilePath))
				return;

			doc.FilePath = System.IO.Path.Combine(fmPath, doc.FilePath);
        }

        public static void RemoveFMPath(DocumentScanList docList, string fmPath)
        {
            if (docList == null || docList.DocumentsList == null || !docList.DocumentsList.Any())
                return;

            foreach (var doc in docList.DocumentsList)
                RemoveFMPath(doc, fmPath);
        }

        public static void RemoveFMPath(DocumentScan doc, string fmPath)
        {
            if (string.IsNullOrEmpty(doc.FilePath))
                return;

            if (!System.IO.Path.IsPathRooted(doc.FilePath))
                return;

            // Only a leading fmPath followed by a separator is removed. For example
            // "C:\\F\\a.pdf" with "C:\\F" becomes "a.pdf".
            var prefix = fmPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            // The match is case-sensitive, so "c:\f\a.pdf" with "C:\F" stays rooted. TrimStart
            // also drops doubled separators, so "C:\F\\a.pdf" becomes "a.pdf".
            if (doc.FilePath.StartsWith(prefix, StringComparison.Ordinal))
                doc.FilePath = doc.FilePath.Substring(prefix.Length).TrimStart(System.IO.Path.DirectorySeparatorChar);
        }
    }
}
