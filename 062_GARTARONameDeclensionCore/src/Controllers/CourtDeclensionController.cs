using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core.Controllers
{
    /// <summary>
    /// Склонение названий судов: суды, чьи названия склоняются целиком по словарю, и части названий,
    /// которые не склоняются (где находится суд).
    /// </summary>
    internal static class CourtDeclensionController
    {
        /// <summary>
        /// Названия судов с готовыми склонениями; ключи сравниваются без учёта регистра.
        /// </summary>
        internal static readonly Dictionary<string, Declension<string>> DictionaryWithDeclensionByFullText = new Dictionary<string, Declension<string>>(StringComparer.OrdinalIgnoreCase)
        {
            { "Верховный Суд Российской Федерации", Forms("Верховный Суд", "Верховного Суда", "Верховному Суду", "Верховный Суд", "Верховным Судом", "Верховном Суде", " Российской Федерации") },
            { "Конституционный Суд Российской Федерации", Forms("Конституционный Суд", "Конституционного Суда", "Конституционному Суду", "Конституционный Суд", "Конституционным Судом", "Конституционном Суде", " Российской Федерации") },
            { "Суд по интеллектуальным правам", Forms("Суд", "Суда", "Суду", "Суд", "Судом", "Суде", " по интеллектуальным правам") },
        };

        /// <summary>
        /// Части названия суда после слова «суд» (его место: края, области, города, округа, участка) не склоняются.
        /// </summary>
        private static readonly Regex CourtPlacePattern = new Regex(@"(?<=\b[Сс]уд(а|у|ом|е)?\s)[^{}]+$");

        /// <summary>
        /// Текст целиком совпадает с названием суда из словаря.
        /// </summary>
        internal static bool CheckTextByPatterns(string text, RegexOptions regexOptions)
        {
            return DeclensionUtils.CheckTextByPatterns(text, DictionaryWithDeclensionByFullText.Keys.Select(k => "^" + Regex.Escape(k) + "$"), regexOptions);
        }

        /// <summary>
        /// Заменяет место суда на метку {n}; метки слов, уже стоящие в тексте, сохраняются под своими номерами,
        /// так что string.Format со списком exceptionPatterns возвращает и их, и место суда.
        /// </summary>
        internal static void CourtExceptionsProcessing(ref string text, ref List<string> exceptionPatterns)
        {
            var match = CourtPlacePattern.Match(text);
            if (!match.Success)
            {
                return;
            }
            int placeholders = Regex.Matches(text, @"\{\d+\}").Count;
            for (int i = 0; i < placeholders; i++)
            {
                exceptionPatterns.Add("{" + i + "}");
            }
            exceptionPatterns.Add(match.Value);
            text = text.Substring(0, match.Index) + "{" + placeholders + "}";
        }

        /// <summary>
        /// Падеж, который не удалось получить, остаётся в именительном.
        /// </summary>
        internal static void CourtCorrectionProcessing(Declension<string> declension)
        {
            if (string.IsNullOrEmpty(declension.Nominative))
            {
                return;
            }
            declension.Genitive = string.IsNullOrEmpty(declension.Genitive) ? declension.Nominative : declension.Genitive;
            declension.Dative = string.IsNullOrEmpty(declension.Dative) ? declension.Nominative : declension.Dative;
            declension.Accusative = string.IsNullOrEmpty(declension.Accusative) ? declension.Nominative : declension.Accusative;
            declension.Ablative = string.IsNullOrEmpty(declension.Ablative) ? declension.Nominative : declension.Ablative;
            declension.Prepositional = string.IsNullOrEmpty(declension.Prepositional) ? declension.Nominative : declension.Prepositional;
        }

        private static Declension<string> Forms(string nominative, string genitive, string dative, string accusative, string ablative, string prepositional, string rest)
        {
            return new Declension<string>()
            {
                Nominative = nominative + rest,
                Genitive = genitive + rest,
                Dative = dative + rest,
                Accusative = accusative + rest,
                Ablative = ablative + rest,
                Prepositional = prepositional + rest,
            };
        }
    }
}
