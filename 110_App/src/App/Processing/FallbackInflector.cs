/*
 * Provides a rule set with no primary rules, so InflectPrimary always returns an empty string. In
 * the secondary pass only the last rule changes the word.
 */
using System.Collections.Generic;
using App.Formats2;
using App.Resources;
using PersonalPropertyReports;

namespace App.Processing
{
    internal class FallbackInflector : InflectorBase
    {
        /// <summary>
        /// Genitive, dative, ablative and prepositional all receive the same ending.
        /// </summary>
        private static Dictionary<WordCase, string> endingForms = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending6Genitive() },
            { WordCase.Genitive, StringTable.FallbackEnding() },
            { WordCase.Dative, StringTable.FallbackEnding() },
            { WordCase.Accusative, StringTable.Ending6Dative() },
            { WordCase.Ablative, StringTable.FallbackEnding() },
            { WordCase.Prepositional, StringTable.FallbackEnding() }
        };

        private static InflectionRule[] primaryRules = new InflectionRule[0];

        /// <summary>
        /// The first two rules carry no endings and return matching words unchanged. The first
        /// pattern is shared with the secondary rules of ExceptionInflector.
        /// </summary>
        private static InflectionRule[] secondaryRules =
        {
            InflectionRule.Create(StringTable.RulePattern3()),
            InflectionRule.Create(StringTable.FallbackPattern1()),
            InflectionRule.Create(StringTable.FallbackPattern2(), endingForms)
        };

        /// <summary>
        /// Both rules lack endings, so a word that matches either comes back unchanged and any
        /// other word comes back as an empty string.
        /// </summary>
        private static InflectionRule[] tertiaryRules =
        {
            InflectionRule.Create(StringTable.FallbackPattern3()),
            InflectionRule.Create(StringTable.FallbackPattern4())
        };

        public override InflectionRule[] CreateDialogModel
        {
            get { return primaryRules; }
        }

        public override InflectionRule[] GetSecondaryRules
        {
            get { return secondaryRules; }
        }

        public override InflectionRule[] GetTertiaryRules
        {
            get { return tertiaryRules; }
        }
    }
}
