namespace App.Lists
{
    using System.Text.RegularExpressions;
    using App.Resources;

    /// <summary>
    /// Поиск частей адреса по регулярным выражениям
    /// </summary>
    public class PatternMatcher
    {
        /// <summary>
        /// Ищет адрес в населённом пункте
        /// </summary>
        public static Match MatchLocality(string text)
        {
            string pattern = StringTable.LocalityAddressPattern();
            return FindMatch(text, pattern);
        }

        /// <summary>
        /// Ищет населённый пункт
        /// </summary>
        public static Match MatchSettlement(string text)
        {
            string pattern = StringTable.SettlementPattern();
            return FindMatch(text, pattern);
        }

        /// <summary>
        /// Ищет регион
        /// </summary>
        public static Match MatchRegion(string text)
        {
            string pattern = StringTable.RegionPattern();
            return FindMatch(text, pattern);
        }

        /// <summary>
        /// Ищет индекс
        /// </summary>
        public static Match MatchIndex(string text)
        {
            return FindMatch(text, StringTable.IndexPattern());
        }

        /// <summary>
        /// Patterns come from StringTable on every call; Regex.Match caches recently used patterns,
        /// so repeated calls need not recompile.
        /// </summary>
        private static Match FindMatch(string text, string pattern)
        {
            // Throws ArgumentException for an invalid pattern and ArgumentNullException for null
            // text; callers catch ArgumentException, which covers both.
            return Regex.Match(text, pattern);
        }

        /// <summary>
        /// Создаёт новый объект поиска
        /// </summary>
        public PatternMatcher()
        {
        }
    }

    /// <summary>
    /// Поиск параметров по регулярным выражениям
    /// </summary>
    public class OptionPatternMatcher
    {
        /// <summary>
        /// Ищет по строгому шаблону
        /// </summary>
        public static Match MatchStrict(string text)
        {
            return FindMatch(text, StringTable.StrictOptionPattern());
        }

        /// <summary>
        /// Ищет по нестрогому шаблону
        /// </summary>
        public static Match MatchLoose(string text)
        {
            return FindMatch(text, StringTable.LooseOptionPattern());
        }

        /// <summary>
        /// Ищет без учёта регистра
        /// </summary>
        public static Match MatchIgnoreCase(string text)
        {
            // Only this matcher ignores case; the strict and loose patterns are case-sensitive.
            return FindMatch(text, StringTable.IgnoreCaseOptionPattern(), RegexOptions.IgnoreCase);
        }

        private static Match FindMatch(string text, string pattern)
        {
            return Regex.Match(text, pattern);
        }

        private static Match FindMatch(string text, string pattern, RegexOptions options)
        {
            return Regex.Match(text, pattern, options);
        }

        /// <summary>
        /// Создаёт новый объект поиска
        /// </summary>
        public OptionPatternMatcher()
        {
        }
    }
}
