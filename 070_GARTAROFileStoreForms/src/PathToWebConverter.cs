/*
 * Converts the FilePath of document scans in place between local file paths and file URLs, for
 * whole lists or single documents, so the web page works with URLs and the controller gets local
 * paths back.
 */
using OBVEVO.Domain.DocumentScans;
using System;
using System.Linq;

namespace GARTARO.FileStore.Forms
{
    internal static class PathToWebConverter
    {
        public static void ConvertPathToURL(DocumentScanList documents)
        {
            // A null wrapper, a null list or an empty list is left as it is.
            if (documents is null || documents.DocumentsList is null || !documents.DocumentsList.Any())
            {
                return;
            }

            foreach (var doc in documents.DocumentsList)
            {
                ConvertPathToURL(doc);
            }
        }

        public static void ConvertPathToURL(DocumentScan document)
        {
            document.FilePath = ConvertPathToURL(document.FilePath);
        }

        public static string ConvertPathToURL(string filepath)
        {
            return new Uri(filepath).ToString();
        }

        public static void ConvertURLToPath(DocumentScanList documents)
        {
            if (documents is null || documents.DocumentsList is null || !documents.DocumentsList.Any())
            {
                return;
            }

            foreach (var doc in documents.DocumentsList)
            {
                ConvertURLToPath(doc);
            }
        }

        public static void ConvertURLToPath(DocumentScan document)
        {
            document.FilePath = ConvertURLToPath(document.FilePath);
        }

        public static string ConvertURLToPath(string urlOfFile)
        {
            return new Uri(urlOfFile).LocalPath;
        }
    }
}
