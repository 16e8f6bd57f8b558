/*
 * Attaches a display name to message enum members and works out its genitive form. That form is
 * either given explicitly or derived by replacing a known leading nominative word with its
 * genitive from a fixed table. Derivation lowercases the name and capitalizes only the first
 * letter of the result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Interop.Elrolor.Model
{
    #region Класс EfrsbMessageAttribute

    /// <summary>
    /// Класс представляющий аттрибут сообщения ЕФРСБ.
    /// </summary>
    public class EfrsbMessageAttribute : Attribute
    {
        /// <summary>
        /// Наименование сообщения.
        /// </summary>
        public string MessageName { get; private set; }

        /// <summary>
        /// Наименование сообщения в родительном падеже.
        /// </summary>
        public string GenitiveName { get; private set; }

        #region Конструкторы

        /// <summary>
        /// Создание экземпляра класса EfrsbMessageAttribute.
        /// </summary>
        public EfrsbMessageAttribute()
        {
            MessageName = string.Empty;
            GenitiveName = string.Empty;
        }

        /// <summary>
        /// Создание экземпляра класса EfrsbMessageAttribute.
        /// </summary>
        /// <param name="messageName">Наименование сообщения.</param>
        public EfrsbMessageAttribute(string messageName)
        {
            MessageName = messageName;
            // The genitive is derived once, here at attribute construction.
            GenitiveName = GenitiveNameConverter(messageName);
        }

        /// <summary>
        /// Создание экземпляра класса EfrsbMessageAttribute.
        /// </summary>
        /// <param name="messageName">Наименование сообщения.</param>
        /// <param name="prepositionalName">Наименование сообщения в родительном падеже.</param>
        public EfrsbMessageAttribute(string messageName, string prepositionalName)
        {
            // The second argument is stored unchanged as the genitive form, bypassing derivation.
            MessageName = messageName;
            GenitiveName = prepositionalName;
        }

        private string GenitiveNameConverter(string name)
        {
            if (string.IsNullOrEmpty(name))
                return string.Empty;

            // Lowercasing is needed because the table keys are lowercase. It also means an
            // unmatched name comes back entirely lowercase, not as it was given.
            name = name.ToLower();

            // The two-word key is checked before splitting, because the first word alone,
            // "судебный", is not in the table.
            if (name.StartsWith("судебный акт"))
                return ToUpperFirstLetter(ReplaceFirst(name, "судебный акт", words["судебный акт"]));

            // For example, "Сообщение о собрании" lowers to "сообщение о собрании", its first word
            // maps to "сообщения", and the result is "Сообщения о собрании".
            var firstWord = name.Split(' ').FirstOrDefault();
            if (words.ContainsKey(firstWord))
                return ToUpperFirstLetter(ReplaceFirst(name, firstWord, words[firstWord]));

            return name;
        }

        private static string ReplaceFirst(string text, string oldToken, string newToken)
        {
            // Only the first match is replaced, so later repeats of the word in the name stay as
            // they were.
            var regex = new Regex(oldToken);
            return regex.Replace(text, newToken, 1);
        }

        public static string ToUpperFirstLetter(string source)
        {
            if (string.IsNullOrEmpty(source))
                return string.Empty;

            char[] letters = source.ToCharArray();
            letters[0] = char.ToUpper(letters[0]);
            return new string(letters);
        }

        /// <summary>
        /// Keys are lowercase nominative forms, and values are their genitive forms.
        /// </summary>
        static Dictionary<string, string> words = new Dictionary<string, string>
        {
            {"сообщение", "сообщения"},
            {"сведения", "сведений"},
            {"объявление", "объявления"},
            {"решение", "решения"},
            {"информация", "информации"},
            {"предложение", "предложения"},
            {"судебный акт", "судебного акта"},
            {"заявление", "заявления"},
            {"уведомление", "уведомления"},
            {"отчет", "отчета"},
            {"извещение", "извещения"},
            {"результаты", "результатов"},
        };

        #endregion
    }

    #endregion
}
