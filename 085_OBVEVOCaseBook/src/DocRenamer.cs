/*
 * Produces file path variants through a trailing " (n)" counter in the file name, keeping
 * directory and extension.
 */
using System.IO;
using System.Text.RegularExpressions;

namespace OBVEVO.CaseBook
{
    public class DocRenamer
    {
        public static string MarkFileAsDuplicate(string filePath)
        {
            var existFileNamePattern = new Regex(@"^.*\ \(\d+\)$");
            var fileName = Path.GetFileNameWithoutExtension(filePath);
            var extention = Path.GetExtension(filePath);
            var dirName = Path.GetDirectoryName(filePath);
            // Only a name ending in a space and parenthesised digits counts as numbered: doc
            // (1).pdf becomes doc (2).pdf, while doc.pdf or doc(1).pdf gets " (1)" appended,
            // giving doc (1).pdf or doc(1) (1).pdf.
            if (existFileNamePattern.IsMatch(fileName))
            {
                var digitsPattern = new Regex(@"\(\d+\)");
                var matches = digitsPattern.Matches(fileName);
                var firstMatch = matches[matches.Count - 1];
                var newValue = MarkupValue(firstMatch.Value);
                fileName = fileName.Remove(firstMatch.Index, firstMatch.Length);
                fileName = fileName + newValue + extention;
            }
            else
            {
                fileName = fileName + " (1)" + extention;
            }
            // For a bare file name Path.GetDirectoryName gives an empty string, so the result is
            // just the new name.
            filePath = Path.Combine(dirName, fileName);
            return filePath;
        }

        public static string RenameToNotDuplicate(string filePath)
        {
            var existFileNamePattern = new Regex(@"^.*\ \(\d+\)$");
            var fileName = Path.GetFileNameWithoutExtension(filePath);
            var extention = Path.GetExtension(filePath);
            var dirName = Path.GetDirectoryName(filePath);
            // Drops the last parenthesised number and nothing else: a/doc (3).pdf becomes a/doc
            // .pdf with the space kept; an unnumbered path comes back recombined but unchanged.
            if (existFileNamePattern.IsMatch(fileName))
            {
                var digitsPattern = new Regex(@"\(\d+\)");
                var matches = digitsPattern.Matches(fileName);
                var firstMatch = matches[matches.Count - 1];
                var newValue = MarkupValue(firstMatch.Value);
                fileName = fileName.Remove(firstMatch.Index, firstMatch.Length);
                fileName = fileName + extention;
            }
            return Path.Combine(dirName, fileName);
        }

        static string MarkupValue(string value)
        {
            // Strips the parentheses and adds one, so (9) gives (10); a digit run beyond int range
            // makes int.Parse throw OverflowException.
            var trimmed = value.Substring(1, value.Length - 2);
            var num = int.Parse(trimmed);
            num++;
            return string.Format("({0})", num);
        }
    }
}
