/*
 * Adds, bumps or strips a trailing " (n)" counter on a file name, keeping its directory and
 * extension. MarkFileAsDuplicate turns "a.pdf" into "a (1).pdf" and "a (1).pdf" into "a (2).pdf".
 * RenameToNotDuplicate removes the last counter instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Text.RegularExpressions;

namespace OBVEVO.DataExchange
{
    public class DocRenamer
    {

        public static string MarkFileAsDuplicate(string filePath)
        {
            // A name counts as marked only if it ends in a space and bracketed digits; "a(1)" does
            // not match and becomes "a(1) (1)".
            var regex = new Regex(@"^.*\ \(\d+\)$");
            var fileNameWithourExt = Path.GetFileNameWithoutExtension(filePath);
            var ext = Path.GetExtension(filePath);
            var dir = Path.GetDirectoryName(filePath);

            if (regex.IsMatch(fileNameWithourExt))
            {
                var regMatch = new Regex(@"\(\d+\)");
                var brakets = regMatch.Matches(fileNameWithourExt);
                // The last match is the trailing counter, so "a (2) (5)" becomes "a (2) (6)".
                var lastBrakets = brakets[brakets.Count - 1];
                var duplicatedMark = IncCount(lastBrakets.Value);

                // Only the brackets are removed, so the preceding space stays in front of the new
                // mark.
                fileNameWithourExt = fileNameWithourExt.Remove(lastBrakets.Index, lastBrakets.Length);
                fileNameWithourExt = fileNameWithourExt + duplicatedMark + ext;
            }
            else
            {
                fileNameWithourExt = fileNameWithourExt + " (1)" + ext;
            }

            filePath = Path.Combine(dir, fileNameWithourExt);
            return filePath;
        }
        public static string RenameToNotDuplicate(string filePath)
        {
            var regex = new Regex(@"^.*\ \(\d+\)$");
            var fileNameWithourExt = Path.GetFileNameWithoutExtension(filePath);
            var ext = Path.GetExtension(filePath);
            var dir = Path.GetDirectoryName(filePath);

            if (regex.IsMatch(fileNameWithourExt))
            {
                var regMatch = new Regex(@"\(\d+\)");
                var brakets = regMatch.Matches(fileNameWithourExt);
                var lastBrakets = brakets[brakets.Count - 1];

                fileNameWithourExt = fileNameWithourExt.Remove(lastBrakets.Index, lastBrakets.Length);
                fileNameWithourExt += ext;
            }

            return Path.Combine(dir, fileNameWithourExt);
        }

        static string IncCount(string myWord)
        {
            // Drops the outer brackets and parses the digits: "(9)" gives "(10)". Digits beyond
            // int range make int.Parse throw OverflowException.
            string tempstr = myWord.Substring(1, myWord.Length - 2);
            int tempInt = int.Parse(tempstr);
            tempInt++;
            return string.Format("({0})", tempInt);
        }
    }
}
