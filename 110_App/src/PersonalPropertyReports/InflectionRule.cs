/*
 * Pairs a case-insensitive regex with a table of replacement endings per case. Apply replaces
 * every match of the pattern with the ending for the requested case, copying letter case from the
 * matched text. It returns the word unchanged when the rule has no endings or has none for that
 * case.
 */
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace PersonalPropertyReports
{
    /// <summary>
    /// Правило замены окончания слова для заданного падежа.
    /// </summary>
    internal class InflectionRule
    {
        private readonly Regex pattern;
        private readonly Dictionary<WordCase, string> endings;

        private InflectionRule(string pattern, Dictionary<WordCase, string> endings)
        {
            this.pattern = new Regex(pattern, RegexOptions.IgnoreCase);
            this.endings = endings;
        }

        public static InflectionRule Create(string pattern)
        {
            return new InflectionRule(pattern, null);
        }

        public static InflectionRule Create(string pattern, Dictionary<WordCase, string> endings)
        {
            return new InflectionRule(pattern, endings);
        }

        public string Apply(string word, WordCase wordCase)
        {
            if (endings == null || !endings.ContainsKey(wordCase))
            {
                return word;
            }

            // The whole match is replaced, so the pattern must match only the part to be changed.
            return pattern.Replace(word, match => CopyLetterCase(match.Value, endings[wordCase]));
        }

        public bool Matches(string word)
        {
            return pattern.IsMatch(word);
        }

        private static string CopyLetterCase(string source, string ending)
        {
            var result = new StringBuilder();
            var upper = false;
            // Letter case is copied position by position, and once the match runs out, the last
            // seen case carries on. With ending "xyz", a match of "AB" gives "XYZ", "Ab" gives
            // "Xyz", and an empty match gives "xyz".
            for (var i = 0; i < ending.Length; i++)
            {
                if (source.Length > i)
                {
                    upper = char.IsUpper(source[i]);
                }

                result.Append(upper ? char.ToUpper(ending[i]) : char.ToLower(ending[i]));
            }

            return result.ToString();
        }
    }
}
