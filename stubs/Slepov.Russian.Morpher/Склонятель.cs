// Stand-in for the Slepov Russian Morpher declension library (Slepov.Russian.Morpher). It holds only
// the members the callers use and declines with its own suffix rules for Russian: a person's full
// name (surname, first name, patronymic, by gender) in the six cases, the leading noun phrase of a
// title ("Арбитражный суд города Москвы"), and the agreement of a noun with a count. There is no
// dictionary: unusual words keep their ending.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Slepov.Russian.Morpher
{
    /// <summary>Gender of the analysed text; zero is masculine, callers test the value against zero.</summary>
    [Flags]
    public enum РодЧисло
    {
        Муж = 0,
        Женский = 1,
    }

    /// <summary>Hints for the analysis; the callers pass none.</summary>
    public enum Признак
    {
    }

    /// <summary>The analysed text with its forms in the six cases.</summary>
    public interface IСклоняемое
    {
        string Именительный { get; }
        string Родительный { get; }
        string Дательный { get; }
        string Винительный { get; }
        string Творительный { get; }
        string ПредложныйБезПредлога { get; }
        bool ЯвляетсяФИО { get; }
        РодЧисло РодЧисло { get; }
    }

    public class Склонятель
    {
        private static readonly Regex Token = new Regex(@"[А-ЯЁA-Z]\.|[А-Яа-яЁё]+(?:-[А-Яа-яЁё]+)*|\{\d+\}|\s+|.", RegexOptions.Compiled);

        private static readonly HashSet<string> OrganizationWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "ооо", "оао", "зао", "пао", "ао", "нао", "ип", "муп", "гуп", "фгуп", "ано", "нко", "тсж", "снт", "кфх", "тоо",
            "банк", "суд", "управление", "отдел", "отделение", "инспекция", "общество", "фонд", "компания", "служба",
            "администрация", "министерство", "комитет", "департамент", "товарищество", "предприятие", "учреждение",
            "организация", "центр", "корпорация", "агентство", "кооператив", "партнерство", "партнёрство", "россии",
        };

        private static readonly HashSet<string> MaleNamesOnA = new HashSet<string>
        {
            "никита", "илья", "фома", "кузьма", "лука", "савва", "данила", "гаврила", "добрыня", "муса", "иса",
        };

        /// <summary>
        /// Analyses the text: whether it is a person's full name, the gender, and the forms in the
        /// six cases. Empty text gives null.
        /// </summary>
        public IСклоняемое Проанализировать(string text, params Признак[] признаки)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return null;
            }
            var tokens = Token.Matches(text).Cast<Match>().Select(m => m.Value).ToList();
            var words = tokens.Where(IsWord).ToList();
            return AnalyseFullName(tokens, words) ?? AnalysePhrase(tokens, words, text);
        }

        /// <summary>
        /// The form of the noun that goes with the count: 1 запись, 2 записи, 5 записей.
        /// </summary>
        public string Согласовать(uint count, string word)
        {
            if (string.IsNullOrEmpty(word))
            {
                return word;
            }
            uint lastTwo = count % 100, last = count % 10;
            if (lastTwo >= 11 && lastTwo <= 14 || last == 0 || last >= 5)
            {
                return MatchCase(word, GenitivePlural(word.ToLowerInvariant()));
            }
            if (last == 1)
            {
                return word;
            }
            return MatchCase(word, DeclineNoun(word.ToLowerInvariant())[1]);
        }

        private static bool IsWord(string token)
        {
            return char.IsLetter(token[0]) && !token.EndsWith(".");
        }

        private IСклоняемое AnalyseFullName(List<string> tokens, List<string> words)
        {
            if (tokens.Any(t => !IsWord(t) && !char.IsWhiteSpace(t[0]) && !t.StartsWith("{") && !Regex.IsMatch(t, @"^[А-ЯЁA-Z]\.$")))
            {
                return null;
            }
            if (words.Any(w => OrganizationWords.Contains(w)))
            {
                return null;
            }
            var lower = words.Select(w => w.ToLowerInvariant()).ToList();
            bool hasInitials = tokens.Any(t => t.EndsWith("."));
            int patronymic = -1;
            for (int i = 1; i < lower.Count; i++)
            {
                if (IsPatronymic(lower[i]))
                {
                    patronymic = i;
                }
            }
            int surname, firstName;
            if (lower.Count == 3 && patronymic == 2)
            {
                surname = 0; firstName = 1;
            }
            else if (lower.Count == 3 && patronymic == 1)
            {
                surname = 2; firstName = 0;
            }
            else if (lower.Count == 4 && (lower[3] == "оглы" || lower[3] == "кызы" || lower[3] == "улы" || lower[3] == "гызы"))
            {
                surname = 0; firstName = 1; patronymic = 2;
            }
            else if (lower.Count == 1 && hasInitials && LooksLikeSurname(lower[0]))
            {
                surname = 0; firstName = -1;
            }
            else if (lower.Count == 2 && !hasInitials && (LooksLikeSurname(lower[0]) || LooksLikeSurname(lower[1])))
            {
                surname = LooksLikeSurname(lower[0]) ? 0 : 1; firstName = 1 - surname;
            }
            else
            {
                return null;
            }

            bool female = IsFemale(lower, surname, firstName, patronymic);
            var forms = new Dictionary<int, string[]>();
            for (int i = 0; i < lower.Count; i++)
            {
                string[] f;
                if (i == surname) f = DeclineSurname(lower[i], female);
                else if (i == firstName) f = DeclineFirstName(lower[i], female);
                else if (i == patronymic) f = DeclinePatronymic(lower[i], female);
                else f = Same(lower[i]);
                forms[i] = f;
            }
            return Build(tokens, forms, true, female ? РодЧисло.Женский : РодЧисло.Муж);
        }

        private IСклоняемое AnalysePhrase(List<string> tokens, List<string> words, string text)
        {
            bool allUpper = text == text.ToUpperInvariant();
            var forms = new Dictionary<int, string[]>();
            bool female = false, genderSet = false, headSeen = false;
            int index = 0;
            var adjectives = new List<int>();
            foreach (var token in tokens)
            {
                if (headSeen)
                {
                    break;
                }
                if (!IsWord(token))
                {
                    if (char.IsWhiteSpace(token[0]) || token == "-")
                    {
                        continue;
                    }
                    if (index > 0 || token.StartsWith("{"))
                    {
                        headSeen = true;
                    }
                    if (token.StartsWith("{") || token == "\"" || token == "«")
                    {
                        headSeen = true;
                    }
                    continue;
                }
                string lower = token.ToLowerInvariant();
                bool abbreviation = token.Length > 1 && token == token.ToUpperInvariant() && (!allUpper || OrganizationWords.Contains(lower) && lower.Length <= 4);
                if (abbreviation)
                {
                    forms[index++] = Same(lower);
                    continue;
                }
                string[] adjective = DeclineAdjective(lower, false);
                if (adjective != null)
                {
                    if (!genderSet)
                    {
                        female = lower.EndsWith("ая") || lower.EndsWith("яя");
                        genderSet = true;
                    }
                    adjectives.Add(index);
                    forms[index++] = adjective;
                    continue;
                }
                var noun = DeclineNoun(lower);
                if (!genderSet)
                {
                    female = (lower.EndsWith("а") || lower.EndsWith("я") || IsFeminineSoftSign(lower)) && !MaleNamesOnA.Contains(lower);
                    genderSet = true;
                }
                forms[index++] = noun;
                headSeen = true;
            }
            if (!headSeen && adjectives.Count > 0)
            {
                // Only adjectives: a noun made from an adjective (управляющий), which names a person.
                foreach (var i in adjectives)
                {
                    forms[i] = DeclineAdjective(forms[i][0], true);
                }
            }
            return Build(tokens, forms, false, female ? РодЧисло.Женский : РодЧисло.Муж);
        }

        private static Склоняемое Build(List<string> tokens, Dictionary<int, string[]> forms, bool fullName, РодЧисло gender)
        {
            var result = new StringBuilder[6];
            for (int c = 0; c < 6; c++)
            {
                result[c] = new StringBuilder();
            }
            int index = 0;
            foreach (var token in tokens)
            {
                string[] f = null;
                if (IsWord(token))
                {
                    forms.TryGetValue(index++, out f);
                }
                for (int c = 0; c < 6; c++)
                {
                    result[c].Append(f == null ? token : MatchCase(token, f[c]));
                }
            }
            return new Склоняемое(result.Select(b => b.ToString()).ToArray(), fullName, gender);
        }

        private bool IsFemale(List<string> lower, int surname, int firstName, int patronymic)
        {
            if (patronymic >= 0)
            {
                string p = lower[patronymic];
                if (p.EndsWith("на") || p == "кызы" || p == "гызы" || lower.Contains("кызы") || lower.Contains("гызы"))
                {
                    return true;
                }
                if (p.EndsWith("ич") || lower.Contains("оглы") || lower.Contains("улы"))
                {
                    return false;
                }
            }
            string s = lower[surname];
            if (Regex.IsMatch(s, "(ова|ева|ёва|ина|ына|ская|цкая|ая)$"))
            {
                return true;
            }
            if (Regex.IsMatch(s, "(ов|ев|ёв|ин|ын|ий|ый|ой)$"))
            {
                return false;
            }
            if (firstName >= 0)
            {
                string n = lower[firstName];
                return (n.EndsWith("а") || n.EndsWith("я") || n == "любовь") && !MaleNamesOnA.Contains(n);
            }
            return false;
        }

        private static bool IsPatronymic(string w)
        {
            return w.Length > 4 && Regex.IsMatch(w, "(вич|ьич|ич|вна|чна|ична)$");
        }

        private static bool LooksLikeSurname(string w)
        {
            return w.Length > 3 && Regex.IsMatch(w, "(ов|ев|ёв|ин|ын|ова|ева|ёва|ина|ына|ский|цкий|ская|цкая|енко|ук|юк|ян|швили|дзе)$");
        }

        private static string[] Same(string w)
        {
            return new[] { w, w, w, w, w, w };
        }

        private static bool Hushing(char c)
        {
            return "жшчщ".IndexOf(c) >= 0;
        }

        private static bool Velar(char c)
        {
            return "гкх".IndexOf(c) >= 0;
        }

        private static bool IsVowel(char c)
        {
            return "аеёиоуыэюя".IndexOf(c) >= 0;
        }

        private static string[] Forms(string stem, string nom, string gen, string dat, string acc, string ins, string prep)
        {
            return new[] { stem + nom, stem + gen, stem + dat, stem + acc, stem + ins, stem + prep };
        }

        /// <summary>Nouns in -а/-я: книга, Глинка, Мария.</summary>
        private static string[] FirstDeclension(string w)
        {
            string stem = w.Substring(0, w.Length - 1);
            char last = stem.Length > 0 ? stem[stem.Length - 1] : ' ';
            if (w.EndsWith("ия"))
            {
                return Forms(stem, "я", "и", "и", "ю", "ей", "и");
            }
            if (w.EndsWith("я"))
            {
                return Forms(stem, "я", "и", "е", "ю", IsVowel(last) ? "ей" : "ей", "е");
            }
            string gen = Velar(last) || Hushing(last) ? "и" : "ы";
            string ins = Hushing(last) || last == 'ц' ? "ей" : "ой";
            return Forms(stem, "а", gen, "е", "у", ins, "е");
        }

        /// <summary>Masculine nouns ending in a consonant, -й or -ь; acc equals gen for a person.</summary>
        private static string[] MasculineNoun(string w, bool animate)
        {
            string[] f;
            if (w.EndsWith("ий"))
            {
                f = Forms(w.Substring(0, w.Length - 1), "й", "я", "ю", "й", "ем", "и");
            }
            else if (w.EndsWith("й") || w.EndsWith("ь"))
            {
                f = Forms(w.Substring(0, w.Length - 1), w.Substring(w.Length - 1), "я", "ю", w.Substring(w.Length - 1), "ем", "е");
            }
            else
            {
                char last = w[w.Length - 1];
                f = Forms(w, "", "а", "у", "", Hushing(last) || last == 'ц' ? "ем" : "ом", "е");
            }
            if (animate)
            {
                f[3] = f[1];
            }
            return f;
        }

        private static string[] DeclineSurname(string w, bool female)
        {
            if (female)
            {
                if (Regex.IsMatch(w, "(ова|ева|ёва|ина|ына)$"))
                {
                    return Forms(w.Substring(0, w.Length - 1), "а", "ой", "ой", "у", "ой", "ой");
                }
                if (w.EndsWith("ая"))
                {
                    string stem = w.Substring(0, w.Length - 2);
                    string o = Hushing(stem[stem.Length - 1]) ? "ей" : "ой";
                    return Forms(stem, "ая", o, o, "ую", o, o);
                }
                if (w.EndsWith("яя"))
                {
                    return Forms(w.Substring(0, w.Length - 2), "яя", "ей", "ей", "юю", "ей", "ей");
                }
                return w.EndsWith("а") || w.EndsWith("я") ? FirstDeclension(w) : Same(w);
            }
            if (w.Length > 4 && Regex.IsMatch(w, "(ий|ый|ой)$"))
            {
                return DeclineAdjective(w, true);
            }
            if (Regex.IsMatch(w, "(ов|ев|ёв|ин|ын)$"))
            {
                return Forms(w, "", "а", "у", "а", "ым", "е");
            }
            if (Regex.IsMatch(w, "(о|е|и|у|ю|ы|э|их|ых)$"))
            {
                return Same(w);
            }
            if (w.EndsWith("а") || w.EndsWith("я"))
            {
                return FirstDeclension(w);
            }
            return MasculineNoun(w, true);
        }

        private static string[] DeclineFirstName(string w, bool female)
        {
            if (female)
            {
                if (w.EndsWith("а") || w.EndsWith("я"))
                {
                    return FirstDeclension(w);
                }
                if (w.EndsWith("ь"))
                {
                    return Forms(w.Substring(0, w.Length - 1), "ь", "и", "и", "ь", "ью", "и");
                }
                return Same(w);
            }
            if (w.EndsWith("а") || w.EndsWith("я"))
            {
                return FirstDeclension(w);
            }
            if (IsVowel(w[w.Length - 1]))
            {
                return Same(w);
            }
            string stem = w == "павел" ? "павл" : w == "лев" ? "льв" : w == "пётр" || w == "петр" ? "петр" : null;
            if (stem != null)
            {
                var f = MasculineNoun(stem, true);
                f[0] = w;
                return f;
            }
            return MasculineNoun(w, true);
        }

        private static string[] DeclinePatronymic(string w, bool female)
        {
            if (w.EndsWith("на"))
            {
                return Forms(w.Substring(0, w.Length - 1), "а", "ы", "е", "у", "ой", "е");
            }
            if (w.EndsWith("ич"))
            {
                return Forms(w, "", "а", "у", "а", "ем", "е");
            }
            return Same(w);
        }

        /// <summary>Adjectives (and nouns made from them); null when the word is no adjective.</summary>
        private static string[] DeclineAdjective(string w, bool animate)
        {
            if (w.Length < 4)
            {
                return null;
            }
            string stem = w.Substring(0, w.Length - 2);
            char last = stem[stem.Length - 1];
            string ending = w.Substring(w.Length - 2);
            switch (ending)
            {
                case "ый":
                case "ий":
                case "ой":
                    bool soft = ending == "ий" && !Velar(last) && !Hushing(last);
                    string gen = soft || ending == "ий" && Hushing(last) ? "его" : "ого";
                    string dat = gen == "его" ? "ему" : "ому";
                    string ins = ending == "ый" || ending == "ой" && !Velar(last) && !Hushing(last) ? "ым" : "им";
                    string prep = gen == "его" ? "ем" : "ом";
                    return Forms(stem, ending, gen, dat, animate ? gen : ending, ins, prep);
                case "ая":
                    string o = Hushing(last) ? "ей" : "ой";
                    return Forms(stem, "ая", o, o, "ую", o, o);
                case "яя":
                    return Forms(stem, "яя", "ей", "ей", "юю", "ей", "ей");
                case "ое":
                    return Forms(stem, "ое", "ого", "ому", "ое", Velar(last) || Hushing(last) ? "им" : "ым", "ом");
                case "ее":
                    return Forms(stem, "ее", "его", "ему", "ее", "им", "ем");
                default:
                    return null;
            }
        }

        private static bool IsFeminineSoftSign(string w)
        {
            return w.EndsWith("ь") && (Regex.IsMatch(w, "(ость|есть|ись|асть|ядь|адь|сть|вь|зь|нь|мь)$") || w.Length > 1 && Hushing(w[w.Length - 2]));
        }

        /// <summary>Common nouns, taken as inanimate.</summary>
        private static string[] DeclineNoun(string w)
        {
            if (w.EndsWith("ие") || w.EndsWith("ье"))
            {
                return Forms(w.Substring(0, w.Length - 1), "е", "я", "ю", "е", "ем", w.EndsWith("ие") ? "и" : "е");
            }
            if (w.EndsWith("о"))
            {
                return Forms(w.Substring(0, w.Length - 1), "о", "а", "у", "о", "ом", "е");
            }
            if (w.EndsWith("е"))
            {
                return Forms(w.Substring(0, w.Length - 1), "е", "я", "ю", "е", "ем", "е");
            }
            if (w.EndsWith("а") || w.EndsWith("я"))
            {
                return FirstDeclension(w);
            }
            if (IsFeminineSoftSign(w))
            {
                return Forms(w.Substring(0, w.Length - 1), "ь", "и", "и", "ь", "ью", "и");
            }
            if (IsVowel(w[w.Length - 1]))
            {
                return Same(w);
            }
            return MasculineNoun(w, false);
        }

        private static string GenitivePlural(string w)
        {
            if (w.EndsWith("ия") || w.EndsWith("ие"))
            {
                return w.Substring(0, w.Length - 1) + "й";
            }
            if (w.EndsWith("ья"))
            {
                return w.Substring(0, w.Length - 2) + "ей";
            }
            if (w.EndsWith("йка"))
            {
                return w.Substring(0, w.Length - 3) + "ек";
            }
            if (w.EndsWith("а") || w.EndsWith("о"))
            {
                return w.Substring(0, w.Length - 1);
            }
            if (w.EndsWith("я"))
            {
                return w.Substring(0, w.Length - 1) + "ь";
            }
            if (w.EndsWith("ь") || w.EndsWith("е"))
            {
                return w.Substring(0, w.Length - 1) + "ей";
            }
            if (w.EndsWith("й"))
            {
                return w.Substring(0, w.Length - 1) + "ев";
            }
            char last = w[w.Length - 1];
            if (IsVowel(last))
            {
                return w;
            }
            return w + (Hushing(last) ? "ей" : last == 'ц' ? "ев" : "ов");
        }

        /// <summary>Gives the form the letter case of the original word (ИВАНОВ → ИВАНОВА).</summary>
        private static string MatchCase(string original, string form)
        {
            var sb = new StringBuilder(form.Length);
            bool lastUpper = false;
            for (int i = 0; i < form.Length; i++)
            {
                if (i < original.Length)
                {
                    lastUpper = char.IsUpper(original[i]);
                    sb.Append(char.IsLetter(original[i]) && char.ToLowerInvariant(original[i]) == form[i] ? original[i] : lastUpper ? char.ToUpperInvariant(form[i]) : form[i]);
                }
                else
                {
                    sb.Append(lastUpper && original.Length > 1 ? char.ToUpperInvariant(form[i]) : form[i]);
                }
            }
            return sb.ToString();
        }

        private sealed class Склоняемое : IСклоняемое
        {
            private readonly string[] _forms;

            public Склоняемое(string[] forms, bool fullName, РодЧисло gender)
            {
                _forms = forms;
                ЯвляетсяФИО = fullName;
                РодЧисло = gender;
            }

            public string Именительный => _forms[0];
            public string Родительный => _forms[1];
            public string Дательный => _forms[2];
            public string Винительный => _forms[3];
            public string Творительный => _forms[4];
            public string ПредложныйБезПредлога => _forms[5];
            public bool ЯвляетсяФИО { get; }
            public РодЧисло РодЧисло { get; }
        }
    }
}
