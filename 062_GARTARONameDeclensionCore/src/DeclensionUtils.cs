using GARTARO.NameDeclension.Core.Controllers;
using log4net;
using OBVEVO.Domain.Declension;
using Slepov.Russian.Morpher;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.NameDeclension.Core
{
    /// <summary>
    /// Утилита для работы со склонениями текста
    /// </summary>
    public static class DeclensionUtils
    {
        private static ILog _log = LogManager.GetLogger(typeof(DeclensionUtils));
        private static Склонятель _morpher;

        /// <summary>
        /// The first call creates the instance and later calls reuse it. The null check and
        /// assignment are not synchronised, so two threads racing on the first call may each build
        /// one.
        /// </summary>
        public static Склонятель Morpher => _morpher ?? (_morpher = new Склонятель());

        /// <summary>
        /// Получить полное ФИО
        /// </summary>
        /// <param name="info">Элемент для запроса</param>
        /// <param name="padezh"> Падеж для склонения</param>
        /// <returns>Полное ФИО</returns>
        public static string GetFullName(this DeclensionFIOInfo info, Padezh padezh = Padezh.Nominative)
        {
            // Picks the stored form for the requested case. An unknown enum value yields an empty
            // string rather than throwing.
            switch (padezh)
            {
                case Padezh.Nominative:
                    return GetFullName(info.Nominative);
                case Padezh.Genitive:
                    return GetFullName(info.Genitive);
                case Padezh.Dative:
                    return GetFullName(info.Dative);
                case Padezh.Accusative:
                    return GetFullName(info.Accusative);
                case Padezh.Ablative:
                    return GetFullName(info.Ablative);
                case Padezh.PrepositionalNoPreposition:
                    return GetFullName(info.Prepositional);
                default:
                    return string.Empty;
            }
        }/// <summary>
         /// Получить полное ФИО
         /// </summary>
         /// <param name="fio">ФИО</param>
         /// <returns>Полное ФИО</returns>
        public static string GetFullName(this DeclensionFIO fio)
        {
            // The last name is always added, even when null or empty. Only first and middle names
            // are skipped when empty, so "Иванов Иван" comes out without a trailing space.
            var res = new List<string>();
            res.Add(fio.Lastname);
            if (!string.IsNullOrEmpty(fio.Firstname))
            {
                res.Add(fio.Firstname);
            }
            if (!string.IsNullOrEmpty(fio.Middlename))
            {
                res.Add(fio.Middlename);
            }

            return string.Join(" ", res);
        }

        /// <summary>
        /// Получить сокращённое ФИО
        /// </summary>
        /// <param name="info">Элемент для запроса</param>
        /// <param name="padezh"> Падеж для склонения</param>
        /// <returns>Сокращённое ФИО</returns>
        public static string GetShortName(this DeclensionFIOInfo info, Padezh padezh = Padezh.Nominative)
        {
            switch (padezh)
            {
                case Padezh.Nominative:
                    return GetShortName(info.Nominative);
                case Padezh.Genitive:
                    return GetShortName(info.Genitive);
                case Padezh.Dative:
                    return GetShortName(info.Dative);
                case Padezh.Accusative:
                    return GetShortName(info.Accusative);
                case Padezh.Ablative:
                    return GetShortName(info.Ablative);
                case Padezh.PrepositionalNoPreposition:
                    return GetShortName(info.Prepositional);
                default:
                    return string.Empty;
            }
        }/// <summary>
         /// Получить сокращённое ФИО
         /// </summary>
         /// <param name="fio">ФИО</param>
         /// <returns>Сокращённое ФИО</returns>
        public static string GetShortName(this DeclensionFIO fio)
        {
            // Builds "Lastname F.M.", e.g. Петров, Сергей, Ильич gives "Петров С.И."; the initials
            // are joined with no space between them.
            var result = fio.Lastname;
            string hyphen = string.Empty;
            if (!string.IsNullOrEmpty(fio.Firstname))
            {
                hyphen += fio.Firstname.Substring(0, 1) + ".";
            }
            if (!string.IsNullOrEmpty(fio.Middlename))
            {
                hyphen += fio.Middlename.Substring(0, 1) + ".";
            }
            // With no first or middle name, the last name is returned alone and without a trailing
            // space.
            if (!string.IsNullOrEmpty(hyphen))
            {
                return result + " " + hyphen;
            }
            return result;
        }


        /// <summary>
        /// Функция склонения текста в нужный падеж
        /// </summary>
        /// <param name="text">Текст</param>
        /// <param name="p">Новый падеж</param>
        /// <returns>Склонённый текст</returns>
        public static string GetTextToPadezh(this string text, Padezh p)
        {
            // Null and empty input is returned unchanged. Any text whose analysis gives an empty
            // nominative is also returned as given, whatever case was asked for.
            if (string.IsNullOrEmpty(text)) return text;
            var declension = GetTextToDeclension(text);
            if (string.IsNullOrEmpty(declension.Nominative)) return text;
            switch (p)
            {
                case Padezh.Nominative:
                    return declension.Nominative;
                case Padezh.Genitive:
                    return declension.Genitive;
                case Padezh.Dative:
                    return declension.Dative;
                case Padezh.Accusative:
                    return declension.Accusative;
                case Padezh.Ablative:
                    return declension.Ablative;
                case Padezh.PrepositionalNoPreposition:
                    return declension.Prepositional;
                default:
                    return text;
            }
        }

        /// <summary>
        /// Функция склонения текста во все падежи
        /// </summary>
        /// <param name="text">Текст</param>
        /// <returns>Склонённый текст</returns>
        public static Declension<string> GetTextToDeclension(string text)
        {
            // A whole-text match on the stored court patterns takes precedence over all other
            // processing. The result is read from the dictionary by the exact text, so it relies
            // on that dictionary holding a key for every text the patterns accept.
            if (CourtDeclensionController.CheckTextByPatterns(text, RegexOptions.IgnoreCase))
            {
                return CourtDeclensionController.DictionaryWithDeclensionByFullText[text];
            }

            /*Исключения из обработки */
            //АС 
            if (text.StartsWith("АС ", StringComparison.Ordinal))
            {
                return new Declension<string>()
                {
                    Nominative = text,
                    Genitive = text,
                    Dative = text,
                    Accusative = text,
                    Ablative = text,
                    Prepositional = text,
                };
            }

            /*Обработка слов исключений */
            var words = new List<string>();
            var sourceText = text;
            // Quoted parts and listed abbreviations become {0}, {1}, … placeholders so the
            // morphology analyser leaves them alone. They are put back after declension in the
            // same order.
            WordExceptionsProcessing(ref text, ref words);
            //Обработка судов по паттернам из бд
            var exceptionPatterns = new List<string>();
            // Court fragments from the database are also replaced with placeholders. They are
            // substituted before the word placeholders, so both sets must use numbering that does
            // not collide.
            CourtDeclensionController.CourtExceptionsProcessing(ref text, ref exceptionPatterns);

            var s = Morpher.Проанализировать(text);
            Declension<string> res = new Declension<string>();
            try
            {
                // When the analyser returns null, res keeps null forms and is handled by the
                // empty-nominative branch below.
                if (s != null)
                {
                    res.Nominative = s.Именительный;
                    res.Genitive = s.Родительный;
                    res.Dative = s.Дательный;
                    res.Accusative = s.Винительный;
                    res.Ablative = s.Творительный;
                    // The prepositional form is taken without a preposition, so callers add
                    // "о"/"в" themselves.
                    res.Prepositional = s.ПредложныйБезПредлога;
                }
                /*Подстановка обратно судов по паттернам из итоговой строки*/
                if (exceptionPatterns.Any())
                {
                    // string.Format turns the analyser output back into text. Any literal brace left
                    // in the text makes it throw here, and the catch below returns the text as is.
                    res.Nominative = string.Format(res.Nominative, exceptionPatterns.ToArray());
                    res.Genitive = string.Format(res.Genitive, exceptionPatterns.ToArray());
                    res.Dative = string.Format(res.Dative, exceptionPatterns.ToArray());
                    res.Accusative = string.Format(res.Accusative, exceptionPatterns.ToArray());
                    res.Ablative = string.Format(res.Ablative, exceptionPatterns.ToArray());
                    res.Prepositional = string.Format(res.Prepositional, exceptionPatterns.ToArray());
                }
            }
            catch
            {
                _log.ErrorFormat("Ошибка при склонении слова \\\"{0}\\\", необходимо дополнить словарь исключений", text);
                return new Declension<string>()
                {
                    Nominative = sourceText,
                    Genitive = sourceText,
                    Dative = sourceText,
                    Accusative = sourceText,
                    Ablative = sourceText,
                    Prepositional = sourceText,
                };
            }
            //На случай незаполненного именительного падежа
            if (string.IsNullOrEmpty(res.Nominative) && words.Count == 0)
            {
                CourtDeclensionController.CourtCorrectionProcessing(res);
                return new Declension<string>()
                {
                    Nominative = sourceText,
                    Genitive = sourceText,
                    Dative = sourceText,
                    Accusative = sourceText,
                    Ablative = sourceText,
                    Prepositional = sourceText,
                };
            }
            else if (words.Count == 0)
            {
                CourtDeclensionController.CourtCorrectionProcessing(res);
                return res;
            }
            //Подстановка обратно измененных слов
            if (words.Count > 0)
            {
                try
                {
                    res.Nominative = string.Format(res.Nominative, words.ToArray());
                    res.Genitive = string.Format(res.Genitive, words.ToArray());
                    res.Dative = string.Format(res.Dative, words.ToArray());
                    res.Accusative = string.Format(res.Accusative, words.ToArray());
                    res.Ablative = string.Format(res.Ablative, words.ToArray());
                    res.Prepositional = string.Format(res.Prepositional, words.ToArray());
                }
                catch
                {
                    _log.ErrorFormat("Ошибка при склонении слова \\\"{0}\\\", необходимо дополнить словарь исключений", text);
                    return new Declension<string>()
                    {
                        Nominative = sourceText,
                        Genitive = sourceText,
                        Dative = sourceText,
                        Accusative = sourceText,
                        Ablative = sourceText,
                        Prepositional = sourceText,
                    };
                }
            }
            CourtDeclensionController.CourtCorrectionProcessing(res);
            try
            {
                // An empty nominative makes IndexOf throw, and the catch then returns the text
                // undeclined in every case. Both branches otherwise return res.
                if (res.Nominative.IndexOf('"') > -1 || res.Nominative.IndexOf("«") > -1 || res.Nominative.IndexOf("»") > -1)
                {
                    return res;
                }
            }
            catch
            {
                _log.ErrorFormat("Ошибка при склонении слова \\\"{0}\\\", необходимо дополнить словарь исключений", text);
                return new Declension<string>()
                {
                    Nominative = sourceText,
                    Genitive = sourceText,
                    Dative = sourceText,
                    Accusative = sourceText,
                    Ablative = sourceText,
                    Prepositional = sourceText,
                };
            }
            return res;
        }

        /// <summary>
        /// Набор слов, которые не изменяются при склонении
        /// </summary>
        private static string[] s_indeclinableWords
        {
            get
            {
                // Builds a new array on every access. Matching against it ignores case, so "югра"
                // also matches "ЮГРА".
                return new string[]
                {
                    "АС",
                    "ГИБДД",
                    "ГИМС",
                    "ИП",
                    "ИФНС",
                    "МИФНС",
                    "МВД",
                    "ОССП",
                    "ОУССП",
                    "ОУФССП",
                    "РАЙОНА",
                    "России",
                    "РТИ",
                    "ССП",
                    "УГИБДД",
                    "УМВД",
                    "УНЦУКУЛЬСКОГО",
                    "УССП",
                    "УФССП",
                    "ФССП",
                    "югра",
                    "югры",
                    "ЦККИ",
                    "ОГИБДД",
                    "Почта банк",
                    "ОСП",
                    "Чувашии",
                    "УФНС",
                    "Ведущих",
                    "ОСФР"
                };
            }
        }

        private static void WordExceptionsProcessing(ref string text, ref List<string> notChangingWords)
        {
            // The pattern matches either a "…" or «…» quoted run, or a single word starting with a
            // Cyrillic letter. Quoted runs are always protected.
            var first = @"(?:\"").*?(?>"")|(?:«).*?(?>»)|\b[А-ЯЁа-яё]\w*\b";
            var matches = Regex.Matches(text, first);
            int k = 0;
            var words = s_indeclinableWords;

            for (int i = 0; i < matches.Count; i++)
            {
                var word = matches[i].Value;
                bool matched = false;
                // Words that match an entry in the list are protected; all other unquoted words
                // are skipped. A «…» run contains no '"', so it is protected only if it equals a
                // listed word.
                if (!word.Contains("\""))
                {
                    foreach (var indeclinableWord in words)
                    {
                        if (word?.ToLower() == indeclinableWord?.ToLower())
                        {
                            matched = true;

                            break;
                        }
                    }
                    if (!matched)
                    {
                        continue;
                    }
                }
                // Listed words are substituted only where they stand as whole words, so "АС"
                // inside "КРАСНОДАРСКИЙ" stays as is; later matches are taken from the text as it
                // was before any replacement.
                text = matched ? Regex.Replace(text, @"(?<!\w)" + Regex.Escape(word) + @"(?!\w)", '{' + k.ToString() + '}') : text.Replace(word, '{' + k.ToString() + '}');
                notChangingWords.Add(word);
                k++;
            }
        }

        /// <summary>
        /// Получить тип текста в зависимости от регистра его букв
        /// </summary>
        /// <param name="text">Текст</param>
        private static TextCaseType GetTextCaseType(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return TextCaseType.None;
            }

            // Text with no letters counts as all capitals, because ToUpper leaves it unchanged.
            if (text == text.ToUpper())
            {
                return TextCaseType.AllCharactersCapitalized;
            }

            if (char.IsUpper(text[0]))
            {
                return TextCaseType.FirstCharacterCapitalized;
            }

            return TextCaseType.None;
        }

        public static string ReplaceWithSavingCase(string originText, string oldValue, string newValue)
        {
            switch (GetTextCaseType(oldValue))
            {
                case TextCaseType.FirstCharacterCapitalized:
                    // Throws on an empty newValue once oldValue starts with a capital letter.
                    newValue = newValue.First().ToString().ToUpper() + newValue.Substring(1);
                    break;
                case TextCaseType.AllCharactersCapitalized:
                    newValue = newValue.ToUpper();
                    break;
            }

            // Replaces every occurrence in originText, with the case taken from oldValue.
            return originText.Replace(oldValue, newValue);
        }

        /// <summary>
        /// Проверка текста на соответсвие набору патернов
        /// </summary>
        /// <param name="text">Проверяемый текст</param>
        /// <param name="exPatterns">Набор регулярных выражений</param>
        /// <param name="regexOptions">Опции регуляренных выражений</param>
        public static bool CheckTextByPatterns(string text, IEnumerable<string> exPatterns, RegexOptions regexOptions = RegexOptions.IgnoreCase)
        {
            foreach (var exPattern in exPatterns)
            {
                // Returns true on the first pattern that matches; an empty pattern set gives
                // false.
                if (Regex.Match(text, exPattern, regexOptions).Success)
                {
                    return true;
                }
            }

            return false;
        }


        /// <summary>
        /// Функция склонения текста из Declension в нужный падеж
        /// </summary>
        /// <param name="declension">Declension текст</param>
        /// <param name="p">Новый падеж</param>
        /// <returns>Склонённый текст</returns>
        public static string GetTextToPadezh(Declension<string> declension, Padezh p)
        {
            switch (p)
            {
                case Padezh.Genitive:
                    return declension.Genitive;
                case Padezh.Dative:
                    return declension.Dative;
                case Padezh.Accusative:
                    return declension.Accusative;
                case Padezh.Ablative:
                    return declension.Ablative;
                case Padezh.PrepositionalNoPreposition:
                    return declension.Prepositional;
                default:
                    // Nominative and any unknown value both give the nominative, unlike the text
                    // overload, which returns the input text for an unknown value.
                    return declension.Nominative;
            }
        }

        private enum TextCaseType
        {
            None = 0,
            FirstCharacterCapitalized = 1,
            AllCharactersCapitalized = 2,
        }
    }
}
