namespace PersonalPropertyReports
{
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using App.Resources;
    using OBVEVO.Domain.Declension;

    /// <summary>
    /// Склонение организационно-правовых форм.
    /// </summary>
    public class OrganizationInflector
    {
        #region Consts
        /// <summary>
        /// Case-sensitive literal; \b uses .NET Unicode word characters, so it works with Cyrillic.
        /// </summary>
        private const string EnIpOrgForm = @"\bорганизация\b";
        private const char DoubleQuoteChar = '"';
        #endregion

        #region Static Methods
        /// <summary>
        /// Возвращает признак, указывающий, начинается ли заданная строка с организационной формы.
        /// </summary>
        /// <param name="orgFormString">Строка, которая может быть началом организационно-правовой формы.</param>
        /// <returns>Признак, указывающий, начинается ли заданная строка с организационной формы.</returns>
        private static bool IsBeforeByOrgPhrase(string orgFormString)
        {
            if (string.IsNullOrEmpty(orgFormString))
            {
                return false;
            }

            // Prefix test ignores case under the current culture, so results can vary with the
            // thread culture.
            foreach (var source in sources)
            {
                if (orgFormString.StartsWith(source, true, System.Globalization.CultureInfo.CurrentCulture))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Возвращает склонение организационной формы по падежу.
        /// </summary> 
        /// <param name="phrase">Организационная форма в именительном падеже.</param>
        /// <param name="conjugationType">Падеж.</param>
        /// <returns>Склонение названия в заданном падеже.</returns>
        private static string NounRuleSolver(string phrase, Padezh conjugationType)
        {
            // The standard declension is computed for every case; only the matched exception noun
            // is swapped, keeping the case of the matched text.
            var standartDeclension = DeclensionExtensions.Analyze(phrase);
            var match = Regex.Match(standartDeclension.Nominative, StringTable.OrgNounPattern(), RegexOptions.IgnoreCase);

            // nounExceptions keys are lower case, which is why the match is lower-cased.
            if (!match.Success || string.IsNullOrEmpty(match.Value) || !nounExceptions.ContainsKey(match.Value.ToLower()))
            {
                return DeclensionExtensions.Decline(phrase, conjugationType);
            }

            var declension = nounExceptions[match.Value.ToLower()];
            switch (conjugationType)
            {
                case Padezh.Genitive:
                    return DeclensionExtensions.ReplaceWithCase(standartDeclension.Genitive, match.Value, declension.Genitive);
                case Padezh.Dative:
                    return DeclensionExtensions.ReplaceWithCase(standartDeclension.Dative, match.Value, declension.Dative);
                case Padezh.Accusative:
                    return DeclensionExtensions.ReplaceWithCase(standartDeclension.Accusative, match.Value, declension.Accusative);
                case Padezh.Ablative:
                    return DeclensionExtensions.ReplaceWithCase(standartDeclension.Ablative, match.Value, declension.Ablative);
                case Padezh.PrepositionalNoPreposition:
                    return DeclensionExtensions.ReplaceWithCase(standartDeclension.Prepositional, match.Value, declension.Prepositional);
                default:
                    return standartDeclension.Nominative;
            }
        }

        /// <summary>
        /// Возвращает склонение организационной формы по падежу.
        /// </summary>
        /// <param name="orgForm">Организационная форма.</param>
        /// <param name="conjugationType">Падеж.</param>
        /// <returns>Склонение названия в заданном падеже.</returns>
        public static string InflectOrganization(string orgForm, Padezh conjugationType)
        {
            // SpecialWords are regex patterns, but the lookup uses orgForm as an exact key; input
            // that matches without being a key throws KeyNotFoundException.
            if (DeclensionExtensions.MatchAny(orgForm, SpecialWords, RegexOptions.IgnoreCase))
            {
                return DeclensionExtensions.SelectCase(SpecialWordForms[orgForm], conjugationType);
            }

            // Text that does not start with a known legal-form phrase is returned unchanged.
            if (!OrganizationInflector.IsBeforeByOrgPhrase(orgForm))
            {
                return orgForm;
            }

            var cleanOrgForm = string.Empty;
            // Only the text before the first quote or delimiter is declined, and the rest is
            // appended unchanged. Example: a form followed by a quoted name keeps the name as it
            // is. A quote takes priority over either delimiter.
            if (orgForm.IndexOf(OrganizationInflector.DoubleQuoteChar) > -1 || orgForm.IndexOf(StringTable.OrgNameDelimiter()) > -1 || orgForm.IndexOf(StringTable.OrgNameAltDelimiter()) > -1)
            {
                if (orgForm.IndexOf(OrganizationInflector.DoubleQuoteChar) > -1)
                {
                    cleanOrgForm = OrganizationInflector.NounRuleSolver(orgForm.Substring(0, orgForm.IndexOf(OrganizationInflector.DoubleQuoteChar)), conjugationType);
                    cleanOrgForm += orgForm.Substring(orgForm.IndexOf(OrganizationInflector.DoubleQuoteChar));
                }
                else if (orgForm.IndexOf(StringTable.OrgNameDelimiter()) > -1)
                {
                    cleanOrgForm = OrganizationInflector.NounRuleSolver(orgForm.Substring(0, orgForm.IndexOf(StringTable.OrgNameDelimiter())), conjugationType);
                    cleanOrgForm += orgForm.Substring(orgForm.IndexOf(StringTable.OrgNameDelimiter()));
                }
                else
                {
                    cleanOrgForm = OrganizationInflector.NounRuleSolver(orgForm.Substring(0, orgForm.IndexOf(StringTable.OrgNameAltDelimiter())), conjugationType);
                    cleanOrgForm += orgForm.Substring(orgForm.IndexOf(StringTable.OrgNameAltDelimiter()));
                }
            }
            else
            {
                cleanOrgForm = OrganizationInflector.NounRuleSolver(orgForm, conjugationType);
            }

            return cleanOrgForm;
        }
        #endregion

        #region Static Members

        private static readonly string[] sources = { "Общество с ограниченной ответственностью",
            "Коммандитное товарищество", "Открытое Акционерное Общество", "Частное предприятие",
            "Закрытое Акционерное Общество" };

        public static readonly IEnumerable<string> SpecialWords = new List<string>
        {
            StringTable.SpecialWord1(),
            StringTable.SpecialWord2()
        };

        public static readonly Dictionary<string, Declension<string>> SpecialWordForms = new Dictionary<string, Declension<string>>
        {
            { StringTable.SpecialWord1(), new Declension<string> { Nominative = StringTable.SpecialWord1(), Genitive = StringTable.SpecialWord1Genitive(), Dative = StringTable.SpecialWord1Dative(), Accusative = StringTable.SpecialWord1(), Ablative = StringTable.SpecialWord1Ablative(), Prepositional = StringTable.SpecialWord1Prepositional() } },
            { StringTable.SpecialWord2(), new Declension<string> { Nominative = StringTable.SpecialWord2(), Genitive = StringTable.SpecialWord2Genitive(), Dative = StringTable.SpecialWord2Dative(), Accusative = StringTable.SpecialWord2(), Ablative = StringTable.SpecialWord2Ablative(), Prepositional = StringTable.SpecialWord2Prepositional() } }
        };

        /// <summary>
        /// Словарь склонений слов организационно-правовой формы, прописанных вручную: ключ - слово, значение - склонения на 6 падежей.
        /// </summary>
        private static readonly Dictionary<string, Declension<string>> nounExceptions = new Dictionary<string, Declension<string>>()
        {
            { @"организация", new Declension<string>() { Nominative = @"организация", Genitive = @"организации", Dative = @"организации", Accusative = @"организацию", Ablative = @"организацией", Prepositional = @"организации" } }
        };

        #endregion
    }
}
