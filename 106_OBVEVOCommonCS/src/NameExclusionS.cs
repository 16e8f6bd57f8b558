using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
// ReSharper disable InconsistentNaming

namespace OBVEVO.Common.CS
{
    /// <summary>
    /// Rules for men's names: fixed forms for a few first names, plus ending rules for first, last
    /// and middle names.
    /// </summary>
    public class ManNameExclusion : BaseNameExclusion
    {
        public override RegexDecliner[] FirstNameDecliners { get { return MaleFirstNameDecliners; } }
        public override RegexDecliner[] LastNameDecliners { get { return MaleLastNameDecliners; } }
        public override RegexDecliner[] MiddleNameDecliners { get { return MaleMiddleNameDecliners; } }

        /// <summary>
        /// Keys are matched exactly and with case, so "егор" or "Егор " fall through to the regex
        /// rules. Each entry must hold every case that callers pass, or the indexer in
        /// DeclineFirstName throws.
        /// </summary>
        private static Dictionary<string, Dictionary<WordCase, string>> MaleFirstNameException = new Dictionary<string, Dictionary<WordCase, string>>
        {
            {"Егор", new Dictionary<WordCase, string>
            {
                { WordCase.Nominative,              "Егор" },
                { WordCase.Genitive,                "Егора" },
                { WordCase.Dative,                  "Егору" },
                { WordCase.Accusative,              "Егора" },
                { WordCase.Ablative,                "Егором" },
                { WordCase.PrepositionalNoPreposition, "Егоре" }
                }},
            {"Матвей", new Dictionary<WordCase, string>
            {
                { WordCase.Nominative,              "Матвей" },
                { WordCase.Genitive,                "Матвея" },
                { WordCase.Dative,                  "Матвею" },
                { WordCase.Accusative,              "Матвея" },
                { WordCase.Ablative,                "Матвеем" },
                { WordCase.PrepositionalNoPreposition,   "Матвее" }
                }},
            {"Рубен", new Dictionary<WordCase, string>
            {
                { WordCase.Nominative,              "Рубен" },
                { WordCase.Genitive,                "Рубена" },
                { WordCase.Dative,                  "Рубену" },
                { WordCase.Accusative,              "Рубена" },
                { WordCase.Ablative,                "Рубеном" },
                { WordCase.PrepositionalNoPreposition,   "Рубене" }
                }},
           
        };

        /// <summary>
        /// Prepositional "ии" is for first names ("Юрий" → "Юрии"). MaleLastNameEndExcept gives
        /// "ие" instead.
        /// </summary>
        private static Dictionary<WordCase, string> MaleFirstNameEndExcept1 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative,              "ий" },
            { WordCase.Genitive,                "ия" },
            { WordCase.Dative,                  "ию" },
            { WordCase.Accusative,              "ия" },
            { WordCase.Ablative,                "ием" },
            { WordCase.PrepositionalNoPreposition,   "ии" },
        };

        private static Dictionary<WordCase, string> MaleLastNameEndExcept = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative,              "ий" },
            { WordCase.Genitive,                "ия" },
            { WordCase.Dative,                  "ию" },
            { WordCase.Accusative,              "ия" },
            { WordCase.Ablative,                "ием" },
            { WordCase.PrepositionalNoPreposition,   "ие" },
        };

        /// <summary>
        /// The "е" is kept in every case: "…ек" → "…ека", "…еком".
        /// </summary>
        private static Dictionary<WordCase, string> MaleFirstNameEndExcept20 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative,              "ек" },
            { WordCase.Genitive,                "ека" },
            { WordCase.Dative,                  "еку" },
            { WordCase.Accusative,              "ека" },
            { WordCase.Ablative,                "еком" },
            { WordCase.PrepositionalNoPreposition,   "еке" },
        };

        /// <summary>
        /// Soft-sign ending: "…ь" → "…я", "…ю", "…ем".
        /// </summary>
        private static Dictionary<WordCase, string> MaleLastNameEndExcept2 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative,              "ь" },
            { WordCase.Genitive,                "я" },
            { WordCase.Dative,                  "ю" },
            { WordCase.Accusative,              "я" },
            { WordCase.Ablative,                "ем" },
            { WordCase.PrepositionalNoPreposition,   "е" },
        };
        /// <summary>
        /// The ablative takes "ым", not "ом": "…аов" → "…аовым".
        /// </summary>
        private static Dictionary<WordCase, string> MaleLastNameEndExcept3 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, "аов" },
            { WordCase.Genitive, "аова" },
            { WordCase.Dative,"аову" },
            { WordCase.Accusative, "аова" },
            { WordCase.Ablative, "аовым" },
            { WordCase.PrepositionalNoPreposition, "аове" }
        };

        private static RegexDecliner[] MaleFirstNameDecliners =
        {
            RegexDecliner.ReplaceDecliner("ий\\b", MaleFirstNameEndExcept1),
            RegexDecliner.ReplaceDecliner("ек\\b", MaleFirstNameEndExcept20)
        };
        /// <summary>
        /// A decliner without an ending table returns the name unchanged from DeclineByCase and
        /// only reports a match through HasEntry. So "…инко" surnames stay as written.
        /// </summary>
        private static RegexDecliner[] MaleLastNameDecliners =
        {
            
           RegexDecliner.NonReplaceDecliner("инко\\b"),
           RegexDecliner.ReplaceDecliner("ь\\b", MaleLastNameEndExcept2),
           RegexDecliner.ReplaceDecliner("ий\\b", MaleLastNameEndExcept),
           RegexDecliner.ReplaceDecliner("аов\\b", MaleLastNameEndExcept3)
        };

        /// <summary>
        /// These particles count only as whole words, not inside a longer word.
        /// </summary>
        private static RegexDecliner[] MaleMiddleNameDecliners =
        {
            RegexDecliner.NonReplaceDecliner("\\bоглы\\b"),
            RegexDecliner.NonReplaceDecliner("\\bкзы\\b")
        };
        public override string DeclineLastName(string lastName, WordCase decCase)
        {
            // Matches a word of letters а–я ending in "ский", "чий", "цкий" or "ний", in any
            // letter case. Such surnames get null here instead of going through the base rules.
            var regEx = new Regex(@"\b[а-я]+(?<=ский\b)|\b[а-я]+(?<=чий\b)|\b[а-я]+(?<=цкий\b)|\b[а-я]+(?<=ний\b)", RegexOptions.IgnoreCase);
            return regEx.IsMatch(lastName) ? null : base.DeclineLastName(lastName, decCase);
        }

        public override string DeclineFirstName(string firstName, WordCase decCase)
        {
            // A listed name with a WordCase missing from its entry throws KeyNotFoundException
            // instead of falling back to the base rules.
            if (MaleFirstNameException.ContainsKey(firstName))
                return MaleFirstNameException[firstName][decCase];

            return base.DeclineFirstName(firstName, decCase);
        }
    }

    /// <summary>
    /// Pairs an ending pattern, always matched ignoring case, with an optional table of replacement
    /// endings per case.
    /// </summary>
    public class RegexDecliner
    {
        private readonly Regex _entry;
        private readonly Dictionary<WordCase, string> _decEnds;

        private RegexDecliner(string pattern, Dictionary<WordCase, string> nameEnds)
        {
            _entry = new Regex(pattern, RegexOptions.IgnoreCase);
            _decEnds = nameEnds;
        }

        public static RegexDecliner NonReplaceDecliner(string pattern)
        {
            return new RegexDecliner(pattern, null);
        }

        public static RegexDecliner ReplaceDecliner(string pattern, Dictionary<WordCase, string> nameEnds)
        {
            return new RegexDecliner(pattern, nameEnds);
        }

        public string DeclineByCase(string name, WordCase decCase)
        {
            // The name comes back unchanged when there is no table or the case is not in it.
            // Otherwise every match in the string is rewritten, not only the last word.
            return _decEnds != null && _decEnds.ContainsKey(decCase)
                ? _entry.Replace(name,
                                 (m) =>
                                 {
                                     var result = string.Empty;
                                     var makeUpper = false;
                                     // Letter case is copied from the match position by position.
                                     // Positions past its end keep the case of the last matched
                                     // letter, so Ablative gives "ЮРИЙ" → "ЮРИЕМ" and "Юрий" →
                                     // "Юрием".
                                     for (var i = 0; i < _decEnds[decCase].Length; i++)
                                     {
                                         if (m.Value.Length > i)
                                             makeUpper = char.IsUpper(m.Value[i]);

                                         result += makeUpper ? char.ToUpper(_decEnds[decCase][i]) : char.ToLower(_decEnds[decCase][i]);
                                     }
                                     return result;
                                 })
                : name;
        }

        public bool HasEntry(string name)
        {
            return _entry.IsMatch(name);
        }
    }

    /// <summary>
    /// Rules for women's names: no first-name rules, surnames with fixed endings, and middle-name
    /// particles.
    /// </summary>
    public class WomanNameExclusion : BaseNameExclusion
    {
        public override RegexDecliner[] FirstNameDecliners { get { return WomanFirstNameDecliners; } }
        public override RegexDecliner[] LastNameDecliners { get { return WomanLastNameDecliners; } }
        public override RegexDecliner[] MiddleNameDecliners { get { return WomanMiddleNameDecliners; } }
        /// <summary>
        /// "…аова" → "…аовой" in four cases and "…аову" in the accusative.
        /// </summary>
        private static Dictionary<WordCase, string> WomanLastNameEndExcept2 = new Dictionary<WordCase, string>
        {
            { WordCase.Nominative, "аова" },
            { WordCase.Genitive, "аовой" },
            { WordCase.Dative, "аовой" },
            { WordCase.Accusative, "аову" },
            { WordCase.Ablative, "аовой" },
            { WordCase.PrepositionalNoPreposition, "аовой" }
        };

        private static RegexDecliner[] WomanFirstNameDecliners =
        {
        };

        private static RegexDecliner[] WomanLastNameDecliners =
        {
           RegexDecliner.NonReplaceDecliner("инко\\b"),
           RegexDecliner.NonReplaceDecliner("[бвгджзйклмнпрстфхцчшщьо]\\b"),
           RegexDecliner.ReplaceDecliner("аова\\b", WomanLastNameEndExcept2)
        };

        private static RegexDecliner[] WomanMiddleNameDecliners =
        {
            RegexDecliner.NonReplaceDecliner("\\bкызы\\b"),
            RegexDecliner.NonReplaceDecliner("\\bгызы\\b")
        };
    }
}
