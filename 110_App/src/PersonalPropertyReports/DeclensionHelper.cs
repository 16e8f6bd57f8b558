/*
 * Holds static tables and helpers for special-cased words in declension. An exception word is
 * detected by regex, and its six case forms are read from PatternForms. A surname part found in a
 * nominative text is swapped for its fixed forms in the declined text, either for all cases of a
 * Declension at once or for a single Padezh. ExtractProtectedPart replaces a matched fragment with
 * a numbered placeholder and records the fragment.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;
using App.Resources;
using OBVEVO.Domain.Declension;

namespace PersonalPropertyReports
{
    public class DeclensionHelper
    {
        /// <summary>
        /// Each entry is used as a regex pattern, and the same string is also the key of
        /// PatternForms.
        /// </summary>
        public static readonly IEnumerable<string> ExceptionPatterns = new List<string>
        {
            StringTable.ExceptionWord()
        };

        public static readonly Dictionary<string, Declension<string>> PatternForms = new Dictionary<string, Declension<string>>
        {
            {
                StringTable.ExceptionWord(), new Declension<string>
                {
                    Nominative = StringTable.ExceptionWord(),
                    Genitive = StringTable.ExceptionWordGenitive(),
                    Dative = StringTable.ExceptionWordDative(),
                    Accusative = StringTable.ExceptionWord(),
                    Ablative = StringTable.ExceptionWordAblative(),
                    Prepositional = StringTable.ExceptionWordPrepositional()
                }
            }
        };

        /// <summary>
        /// The table is looked up with the lower-cased matched text, so a key only takes effect if
        /// it is stored in lower case. The dative and prepositional reuse the genitive form.
        /// </summary>
        public static readonly Dictionary<string, Declension<string>> ExactForms = new Dictionary<string, Declension<string>>
        {
            {
                StringTable.SurnamePart(), new Declension<string>
                {
                    Nominative = StringTable.SurnamePart(),
                    Genitive = StringTable.SurnamePartGenitive(),
                    Dative = StringTable.SurnamePartGenitive(),
                    Accusative = StringTable.SurnamePartAccusative(),
                    Ablative = StringTable.SurnamePartAblative(),
                    Prepositional = StringTable.SurnamePartGenitive()
                }
            }
        };

        public static bool ContainsExceptionWord(string text, RegexOptions options = RegexOptions.IgnoreCase)
        {
            // The method returns on the first pattern that matches anywhere in text. Options
            // default to IgnoreCase, so letter case is ignored unless the caller passes other
            // options.
            foreach (var pattern in ExceptionPatterns)
            {
                if (Regex.Match(text, pattern, options).Success)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// PatternForms is indexed directly, so word must be an exact, case-sensitive key or
        /// KeyNotFoundException is thrown, even when ContainsExceptionWord matched it
        /// case-insensitively. Nominative and any unlisted case fall to the default branch and
        /// return the nominative form.
        /// </summary>
        public static string GetCaseForm(string word, Padezh padezh)
        {
            switch (padezh)
            {
                case Padezh.Genitive:
                    return PatternForms[word].Genitive;
                case Padezh.Ablative:
                    return PatternForms[word].Ablative;
                case Padezh.Dative:
                    return PatternForms[word].Dative;
                case Padezh.PrepositionalNoPreposition:
                    return PatternForms[word].Prepositional;
                case Padezh.Accusative:
                    return PatternForms[word].Accusative;
                default:
                    return PatternForms[word].Nominative;
            }
        }

        public static void ExtractProtectedPart(ref string text, ref List<string> parts)
        {
            var match = Regex.Match(text, StringTable.ProtectedPartPattern(), RegexOptions.IgnoreCase);
            if (!match.Success || string.IsNullOrEmpty(match.Value))
            {
                return;
            }

            // Every occurrence of the matched text is replaced, but only one entry is recorded.
            // The placeholder number is the list count before Add, so placeholder n refers to
            // parts[n]; for example, with two parts stored, the fragment becomes 2 and is stored
            // at index 2.
            text = text.Replace(match.Value, StringTable.PlaceholderOpen() + parts.Count.ToString() + StringTable.PlaceholderClose());
            parts.Add(match.Value);
        }

        public static void ApplySurnameRules(Declension<string> declension)
        {
            // The surname part is searched for in the nominative. The nominative itself is never
            // rewritten, and the Declension that is passed in is changed in place.
            var match = Regex.Match(declension.Nominative, StringTable.SurnamePartPattern(), RegexOptions.IgnoreCase);
            if (!match.Success || string.IsNullOrEmpty(match.Value) || !ExactForms.ContainsKey(match.Value.ToLower()))
            {
                return;
            }

            var forms = ExactForms[match.Value.ToLower()];
            // For each form, the method passes the text matched in the nominative together with
            // the fixed form for that case.
            declension.Genitive = DeclensionExtensions.ReplaceWithCase(declension.Genitive, match.Value, forms.Genitive);
            declension.Dative = DeclensionExtensions.ReplaceWithCase(declension.Dative, match.Value, forms.Dative);
            declension.Accusative = DeclensionExtensions.ReplaceWithCase(declension.Accusative, match.Value, forms.Accusative);
            declension.Ablative = DeclensionExtensions.ReplaceWithCase(declension.Ablative, match.Value, forms.Ablative);
            declension.Prepositional = DeclensionExtensions.ReplaceWithCase(declension.Prepositional, match.Value, forms.Prepositional);
        }

        public static string ApplyCaseToPart(string nominative, string declined, Padezh padezh)
        {
            // Same lookup as in ApplySurnameRules, but for one case only. Without a recognised
            // part, the declined text is returned as given.
            var match = Regex.Match(nominative, StringTable.SurnamePartPattern(), RegexOptions.IgnoreCase);
            if (!match.Success || string.IsNullOrEmpty(match.Value) || !ExactForms.ContainsKey(match.Value.ToLower()))
            {
                return declined;
            }

            var forms = ExactForms[match.Value.ToLower()];
            switch (padezh)
            {
                case Padezh.Genitive:
                    return DeclensionExtensions.ReplaceWithCase(declined, match.Value, forms.Genitive);
                case Padezh.Ablative:
                    return DeclensionExtensions.ReplaceWithCase(declined, match.Value, forms.Ablative);
                case Padezh.Dative:
                    return DeclensionExtensions.ReplaceWithCase(declined, match.Value, forms.Dative);
                case Padezh.PrepositionalNoPreposition:
                    return DeclensionExtensions.ReplaceWithCase(declined, match.Value, forms.Prepositional);
                case Padezh.Accusative:
                    return DeclensionExtensions.ReplaceWithCase(declined, match.Value, forms.Accusative);
                // Nominative and any unlisted case leave the declined text untouched.
                default:
                    return declined;
            }
        }
    }
}
