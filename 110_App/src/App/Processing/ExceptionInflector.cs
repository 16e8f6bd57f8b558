/*
 * Supplies the rule sets for one kind of word and adds two shortcuts on top of the base passes.
 * The primary pass first looks the word up in a table of fully spelled-out forms and only then
 * falls back to the primary rules. The secondary pass returns null for words that match a skip
 * pattern, and otherwise lets the base exclusions and secondary rules apply. All tables are static
 * and are built once, in declaration order, from the string table.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;
using App.Formats2;
using App.Resources;
using PersonalPropertyReports;

namespace App.Processing
{
    internal class ExceptionInflector : InflectorBase
    {
        /// <summary>
        /// Keys are compared exactly and case-sensitively. Each entry lists six cases, and the
        /// accusative reuses the genitive string, as it does in every ending table below.
        /// </summary>
        private static Dictionary<string, Dictionary<WordCase, string>> fixedWordForms = new Dictionary<string, Dictionary<WordCase, string>>
        {
            {
                StringTable.FixedWord1(), new Dictionary<WordCase, string>
                {
                    { WordCase.Nominative, StringTable.FixedWord1() },
                    { WordCase.Genitive, StringTable.FixedWord1Genitive() },
                    { WordCase.Dative, StringTable.FixedWord1Dative() },
                    { WordCase.Accusative, StringTable.FixedWord1Genitive() },
                    { WordCase.Ablative, StringTable.FixedWord1Ablative() },
                    { WordCase.Prepositional, StringTable.FixedWord1Prepositional() }
                }
            },
            {
                StringTable.FixedWord2(), new Dictionary<WordCase, string>
                {
                    { WordCase.Nominative, StringTable.FixedWord2() },
                    { WordCase.Genitive, StringTable.FixedWord2Genitive() },
                    { WordCase.Dative, StringTable.FixedWord2Dative() },
                    { WordCase.Accusative, StringTable.FixedWord2Genitive() },
                    { WordCase.Ablative, StringTable.FixedWord2Ablative() },
                    { WordCase.Prepositional, StringTable.FixedWord2Prepositional() }
                }
            },
            {
                StringTable.FixedWord3(), new Dictionary<WordCase, string>
                {
                    { WordCase.Nominative, StringTable.FixedWord3() },
                    { WordCase.Genitive, StringTable.FixedWord3Genitive() },
                    { WordCase.Dative, StringTable.FixedWord3Dative() },
                    { WordCase.Accusative, StringTable.FixedWord3Genitive() },
                    { WordCase.Ablative, StringTable.FixedWord3Ablative() },
                    { WordCase.Prepositional, StringTable.FixedWord3Prepositional() }
                }
            }
        };

        private static Dictionary<WordCase, string> endingForms1 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending1Nominative() },
            { WordCase.Genitive, StringTable.Ending1Genitive() },
            { WordCase.Dative, StringTable.Ending1Dative() },
            { WordCase.Accusative, StringTable.Ending1Genitive() },
            { WordCase.Ablative, StringTable.Ending1Ablative() },
            { WordCase.Prepositional, StringTable.Ending1Prepositional() }
        };

        /// <summary>
        /// This table matches endingForms1 except for the prepositional ending. The two tables are
        /// used by the primary and secondary rules built from the same pattern.
        /// </summary>
        private static Dictionary<WordCase, string> endingForms2 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending1Nominative() },
            { WordCase.Genitive, StringTable.Ending1Genitive() },
            { WordCase.Dative, StringTable.Ending1Dative() },
            { WordCase.Accusative, StringTable.Ending1Genitive() },
            { WordCase.Ablative, StringTable.Ending1Ablative() },
            { WordCase.Prepositional, StringTable.Ending2Prepositional() }
        };

        private static Dictionary<WordCase, string> endingForms3 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending3Nominative() },
            { WordCase.Genitive, StringTable.Ending3Genitive() },
            { WordCase.Dative, StringTable.Ending3Dative() },
            { WordCase.Accusative, StringTable.Ending3Genitive() },
            { WordCase.Ablative, StringTable.Ending3Ablative() },
            { WordCase.Prepositional, StringTable.Ending3Prepositional() }
        };

        private static Dictionary<WordCase, string> endingForms4 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending4Nominative() },
            { WordCase.Genitive, StringTable.Ending4Genitive() },
            { WordCase.Dative, StringTable.Ending4Dative() },
            { WordCase.Accusative, StringTable.Ending4Genitive() },
            { WordCase.Ablative, StringTable.Ending4Ablative() },
            { WordCase.Prepositional, StringTable.Ending4Prepositional() }
        };

        private static Dictionary<WordCase, string> endingForms5 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending5Nominative() },
            { WordCase.Genitive, StringTable.LocalText535() },
            { WordCase.Dative, StringTable.Ending5Dative() },
            { WordCase.Accusative, StringTable.LocalText535() },
            { WordCase.Ablative, StringTable.Ending5Ablative() },
            { WordCase.Prepositional, StringTable.LocalText534() }
        };

        private static Dictionary<WordCase, string> endingForms6 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, StringTable.Ending6Nominative() },
            { WordCase.Genitive, StringTable.Ending6Genitive() },
            { WordCase.Dative, StringTable.Ending6Dative() },
            { WordCase.Accusative, StringTable.Ending6Genitive() },
            { WordCase.Ablative, StringTable.Ending6Ablative() },
            { WordCase.Prepositional, StringTable.Ending6Prepositional() }
        };

        /// <summary>
        /// These rule arrays must stay after the ending tables. Static initialisers run in textual
        /// order, so a table declared later would still be null here, and its rule would leave
        /// every word unchanged.
        /// </summary>
        private static InflectionRule[] primaryRules =
        {
            InflectionRule.Create(StringTable.RulePattern1(), endingForms1),
            InflectionRule.Create(StringTable.RulePattern2(), endingForms4)
        };

        /// <summary>
        /// The first rule has no endings, so any word that matches it is returned as is and never
        /// reaches the later rules. RulePattern1 appears again here, paired with endingForms2
        /// instead of endingForms1.
        /// </summary>
        private static InflectionRule[] secondaryRules =
        {
            InflectionRule.Create(StringTable.RulePattern3()),
            InflectionRule.Create(StringTable.RulePattern4(), endingForms5),
            InflectionRule.Create(StringTable.RulePattern5(), endingForms3),
            InflectionRule.Create(StringTable.RulePattern1(), endingForms2),
            InflectionRule.Create(StringTable.RulePattern6(), endingForms6)
        };

        /// <summary>
        /// Neither rule has endings, so the tertiary pass returns the word unchanged when either
        /// pattern matches and an empty string otherwise.
        /// </summary>
        private static InflectionRule[] tertiaryRules =
        {
            InflectionRule.Create(StringTable.RulePattern7()),
            InflectionRule.Create(StringTable.RulePattern8())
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

        public override string Inflect(string word, WordCase wordCase)
        {
            // A new regex is built on every call and is tested case-insensitively for a match
            // anywhere in the word.
            var skipPattern = new Regex(StringTable.InflectionSkipPattern(), RegexOptions.IgnoreCase);
            if (skipPattern.IsMatch(word))
            {
                // This pass returns null here, whereas an unmatched word from the base pass comes
                // back as an empty string, so callers receive two different results.
                return null;
            }

            // The base method then checks the excluded words before it applies secondaryRules.
            return base.Inflect(word, wordCase);
        }

        public override string InflectPrimary(string word, WordCase wordCase)
        {
            // The key must match exactly, including letter case. A matching word bypasses the
            // rules and its form is read straight from the table, which throws
            // KeyNotFoundException for a case not among the six listed.
            if (fixedWordForms.ContainsKey(word))
            {
                return fixedWordForms[word][wordCase];
            }

            return base.InflectPrimary(word, wordCase);
        }
    }
}
