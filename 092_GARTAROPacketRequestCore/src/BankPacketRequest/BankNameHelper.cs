/*
 * Shortens bank titles by collapsing runs of spaces and then replacing full Russian legal-form
 * phrases with their abbreviations, matching case-insensitively.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace GARTARO.PacketRequest.Core.BankPacketRequest
{
    internal static class BankNameHelper
    {
        internal static Dictionary<string,string> _bankAbbreviations;
        internal static Dictionary<string, string> BankAbbreviations
        {
            get
            {
                // Built on first read and cached in the field. Keys are upper case, which
                // ReplaceAbbreviation relies on when it looks up a match through ToUpper.
                return _bankAbbreviations ?? (_bankAbbreviations = new Dictionary<string, string>()
                {
                    {"АКЦИОНЕРНЫЙ КОММЕРЧЕСКИЙ БАНК", "АКБ"},
                    {"ПУБЛИЧНОЕ АКЦИОНЕРНОЕ ОБЩЕСТВО", "ПАО"},
                    {"АКЦИОНЕРНОЕ ОБЩЕСТВО", "АО"},
                });
            }
        }

        internal static string ReplaceAbbreviation(string title)
        {
            if (string.IsNullOrEmpty(title))
                return string.Empty;

            // Keys contain single spaces, so collapsing repeated spaces first lets a title with
            // doubled spaces between the words still match.
            while (title.Contains("  "))
            {
                title = title.Replace("  ", " ");
            }
            var regex = new Regex(string.Join("|", BankAbbreviations.Keys),RegexOptions.IgnoreCase);
            // Each pass replaces every occurrence of the leftmost match. The loop ends because no
            // abbreviation contains a key. For example, "ПУБЛИЧНОЕ АКЦИОНЕРНОЕ ОБЩЕСТВО БАНК"
            // becomes "ПАО БАНК".
            while (regex.IsMatch(title))
            {
                var match = regex.Match(title).ToString();
                title = title.Replace(match, BankAbbreviations[match.ToUpper()]);
            }

            return title;
        }
    }
}
