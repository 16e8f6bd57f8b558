using System.Text.RegularExpressions;

namespace OBVEVO.PDF.Utils.Parser
{
    /// <summary>
    /// Reads a court act's title as the court register gives it ("Определение о введении наблюдения", "Решение о
    /// признании должника банкротом и открытии конкурсного производства").
    /// </summary>
    public static class CourtDocNameParser
    {
        private const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.CultureInvariant;

        /// <summary>
        /// True when the title tells of a procedure being introduced, opened or the debtor declared bankrupt, and
        /// names one of the procedures CourtProcedureParser knows (so an act that ends or extends one does not count).
        /// </summary>
        public static bool IsAboutProcedureStart(string name)
        {
            if (string.IsNullOrWhiteSpace(name)) return false;
            return Regex.IsMatch(name, @"введени|открыти|признани\S*\s.*банкрот", Options)
                && Regex.IsMatch(name, @"реструктуризаци\S* долгов|реализаци\S* имущества|наблюдени|внешне\S* управлени|конкурсно\S* производств|банкрот", Options)
                && !Regex.IsMatch(name, @"завершени|продлени|прекращени|отложени", Options);
        }
    }
}
