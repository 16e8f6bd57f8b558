/*
 * Adds, increments or strips a sequence marker in a file name while keeping its directory and
 * extension. The detection pattern, the marker pattern and the number format all come from
 * StringTable. BumpFileName appends a default marker when none is detected; otherwise it replaces
 * the last marker with one whose number is one higher. RemoveSequenceNumber drops that last
 * marker.
 */
using System.IO;
using System.Text.RegularExpressions;
using App.Resources;

namespace App.CreditorDemands
{
    public class FileNameSequencer
    {
        public static string BumpFileName(string fileName)
        {
            var fileNameOnly = Path.GetFileNameWithoutExtension(fileName);
            var extension = Path.GetExtension(fileName);
            var path = Path.GetDirectoryName(fileName);

            var detector = new Regex(StringTable.LocalText560());
            if (detector.IsMatch(fileNameOnly))
            {
                var r = new Regex(StringTable.LocalText561());
                var matches = r.Matches(fileNameOnly);
                // Only the last marker is touched, so earlier matches in the name survive.
                var match = matches[matches.Count - 1];

                var replacement = GetAutoNumberReplace(match.Value);

                fileNameOnly = fileNameOnly.Remove(match.Index, match.Length);
                // The new marker goes at the end of the name, wherever the old one stood.
                fileNameOnly = fileNameOnly + replacement + extension;
            }
            else
            {
                fileNameOnly = fileNameOnly + StringTable.LocalText562() + extension;
            }

            fileName = Path.Combine(path, fileNameOnly);
            return fileName;
        }

        public static string RemoveSequenceNumber(string fileName)
        {
            var fileNameOnly = Path.GetFileNameWithoutExtension(fileName);
            var extension = Path.GetExtension(fileName);
            var path = Path.GetDirectoryName(fileName);

            var detector = new Regex(StringTable.LocalText560());
            if (detector.IsMatch(fileNameOnly))
            {
                var r = new Regex(StringTable.LocalText561());
                var matches = r.Matches(fileNameOnly);
                var match = matches[matches.Count - 1];

                fileNameOnly = fileNameOnly.Remove(match.Index, match.Length);
                fileNameOnly = fileNameOnly + extension;
            }

            return Path.Combine(path, fileNameOnly);
        }
        private static string GetAutoNumberReplace(string input)
        {
            // Drops the first and last character and parses the rest. For example, a match whose
            // inner text is 12 becomes 13 in the format; non-digit inner text makes int.Parse
            // throw.
            var numString = input.Substring(1, input.Length - 2);
            var number = int.Parse(numString);
            number++;
            return string.Format(StringTable.LocalText563(), number);
        }
    }
}
