/*
 * Inflects a word into a grammatical case by picking the first matching rule from one of three
 * rule sets that subclasses supply. The IResolver members are explicit wrappers: Keys, Keys2 and
 * Entries expose the primary, secondary and tertiary sets, while Resolve, Resolve2 and Resolve3
 * run the secondary, tertiary and primary passes, so the numbering does not line up. Only the
 * secondary pass skips the excluded words first.
 */
using System.Linq;
using App.Resources;
using PersonalPropertyReports;

namespace App.Formats2
{
    /// <summary>
    /// Базовый класс склонения слова по наборам правил.
    /// </summary>
    internal abstract class InflectorBase : IResolver
    {
        /// <summary>
        /// Contains compares with exact, case-sensitive string equality, so a differently
        /// capitalised form is still inflected.
        /// </summary>
        private readonly string[] excludedWords =
        {
            StringTable.ExcludedWord1(),
            StringTable.ExcludedWord2(),
            StringTable.ExcludedWord3(),
            StringTable.ExcludedWord4(),
            StringTable.ExcludedWord5(),
            StringTable.ExcludedWord6()
        };

        public abstract InflectionRule[] CreateDialogModel { get; }

        public abstract InflectionRule[] GetSecondaryRules { get; }

        public abstract InflectionRule[] GetTertiaryRules { get; }

        InflectionRule[] IResolver.Keys
        {
            get { return CreateDialogModel; }
        }

        InflectionRule[] IResolver.Keys2
        {
            get { return GetSecondaryRules; }
        }

        InflectionRule[] IResolver.Entries
        {
            get { return GetTertiaryRules; }
        }

        string IResolver.Resolve(string word, WordCase wordCase)
        {
            return Inflect(word, wordCase);
        }

        string IResolver.Resolve2(string word, WordCase wordCase)
        {
            return InflectTertiary(word, wordCase);
        }

        string IResolver.Resolve3(string word, WordCase wordCase)
        {
            return InflectPrimary(word, wordCase);
        }

        public virtual string InflectPrimary(string word, WordCase wordCase)
        {
            return ApplyRules(word, wordCase, CreateDialogModel);
        }

        public virtual string Inflect(string word, WordCase wordCase)
        {
            if (excludedWords.Contains(word))
            {
                return word;
            }

            return ApplyRules(word, wordCase, GetSecondaryRules);
        }

        public virtual string InflectTertiary(string word, WordCase wordCase)
        {
            return ApplyRules(word, wordCase, GetTertiaryRules);
        }

        private string ApplyRules(string word, WordCase wordCase, InflectionRule[] rules)
        {
            // Rule order matters: the first rule whose pattern matches wins, so an early rule with
            // no endings returns the word unchanged and later rules are never tried. When no rule
            // matches, the result is an empty string, not the word.
            var rule = rules.FirstOrDefault(r => r.Matches(word));
            return rule?.Apply(word, wordCase) ?? string.Empty;
        }
    }
}
