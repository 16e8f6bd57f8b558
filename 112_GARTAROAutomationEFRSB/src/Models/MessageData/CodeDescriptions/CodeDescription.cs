using System;
using System.Linq;

namespace GARTARO.AutomationEFRSB.Models.MessageData.CodeDescriptions
{
    /// <summary>
    /// A reference-book value read from XML: a code plus a short name.
    /// </summary>
    public class CodeDescription
    {
        #region свойства

        /// <summary>
        /// Возвращает или задает код.
        /// </summary>
        public string Code { get; set; }

        /// <summary>
        /// Возвращает или задает краткое наименование.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Возвращает значение кода в виде элемента перечисления.
        /// </summary>
        /// <typeparam name="T">Перечисление, реализующее элемент справочника.</typeparam>
        /// <returns>Значение кода.</returns>
        public T GetCodeValue<T>() where T : struct
        {
            // The struct constraint allows non-enum value types, so it is checked at run time.
            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException("Заданный тип данных должен быть перечислением.");
            }

            // A null or empty code falls through to default(T).
            if (!string.IsNullOrEmpty(Code))
            {
                // Case-sensitive lookup: the code must equal an enum member name exactly, so "abc"
                // does not match "Abc". The ignoreCase flag below never changes the result.
                var enumName = Enum.GetNames(typeof(T)).FirstOrDefault(p => p == Code);
                if (enumName != null)
                {
                    T value;
                    if (Enum.TryParse(enumName, true, out value))
                    {
                        return value;
                    }
                }
            }

            // default(T) is the enum's zero value, which may also be a real member.
            return default(T);
        }

        #endregion свойства
    }
}
