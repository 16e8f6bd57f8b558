using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Вспомогательный класс для генерации кода javascript
    /// </summary>
    public class JavascriptCodeHelper
    {
        /// <summary>
        /// Формирование кода javascript для выполнения
        /// </summary>
        /// <param name="funcName">Имя функции</param>
        /// <param name="oArgs">Аргументы разного типа, которые будут расположены как аргументы функции</param>
        public static string GetJavascriptCode(string funcName, params object[] oArgs)
        {
            // Example: GetJavascriptCode("f", 1, "a'b", true) gives f(1, 'a\'b', true). funcName
            // is inserted as is.
            return $"{funcName}({GetArgsString(oArgs)})";
        }
        /// <summary>
        /// Формирование кода javascript для выполнения
        /// </summary>
        /// <param name="funcName">Имя функции</param>
        /// <param name="mapArgs">Метод, который возвращает строку аргументов для кода javascript, на основе переданных аргументов</param>
        /// <param name="oArgs">Аргументы разного типа, которые будут расположены как аргументы функции</param>
        public static string GetJavascriptCodeClear(string funcName, Func<object[], string> mapArgs, params object[] oArgs)
        {
            // The caller's mapper fully controls the argument text, and no escaping is applied
            // here.
            return $"{funcName}({mapArgs(oArgs)})";
        }
        /// <summary>
        /// Получение строки аргументов из объектов
        /// </summary>
        /// <param name="oArgs">Аргументы разного типа, которые будут расположены как аргументы для функции</param>
        /// <remarks>Строковые объекты и объекты других типов</remarks>
        public static string GetArgsString(params object[] oArgs)
        {
            List<string> sArgs = new List<string>();
            foreach (var item in oArgs)
            {
                sArgs.Add(GetArgsString(item));
            }
            // Arguments are joined with a comma and a space.
            return String.Join(", ", sArgs);
        }
        /// <summary>
        /// Получение строки аргумента из объекта
        /// </summary>
        /// <param name="oArg">Аргумент разного типа, который будет расположен как аргумент javascript</param>
        /// <remarks>Если это строковый объект или объект другого типа, то аргумент будет расположен в кавычках</remarks>
        public static string GetArgsString(object oArg)
        {
            if (oArg == null)
            {
                return "null";
            }
            else if (oArg is Boolean)
            {
                // Boolean.ToString gives True or False, and lowercasing turns these into the
                // JavaScript literals true and false.
                return oArg.ToString().ToLower();
            }
            else if (IsIntegerNumber(oArg))
            {
                // Integers are written as their plain decimal text.
                return oArg.ToString();
            }
            else if (IsFloatNumber(oArg))
            {
                // Invariant culture forces a dot separator, e.g. 1.5 stays 1.5 instead of becoming
                // 1,5 under a Russian culture.
                return String.Format(CultureInfo.InvariantCulture, "{0}", oArg);
            }
            else
            {
                // Everything else, including strings, enums and dates, becomes a single-quoted
                // string literal. The backslash is escaped first, so the backslashes added for the
                // other characters are not doubled.
                return "\'" + oArg.ToString().Replace("\\", "\\\\").Replace("\r", "\\r").Replace("\n", "\\n").Replace("\"", "\\\"").Replace("\'", "\\\'") + "\'";
            }
        }
        /// <summary>
        /// Получение строки аргументов из объектов (без кавычек и добавления символьных последовательностей)
        /// </summary>
        /// <param name="oArgs">Аргументы разного типа, которые будут расположены как аргументы для функции</param>
        /// <remarks>Строковые объекты и объекты других типов</remarks>
        public static string GetArgsStringClear(params object[] oArgs)
        {
            List<string> sArgs = new List<string>();
            foreach (var item in oArgs)
            {
                sArgs.Add(GetArgsStringClear(item));
            }
            return String.Join(", ", sArgs);
        }
        /// <summary>
        /// Получение строки аргумента из объекта (без кавычек и добавления символьных последовательностей)
        /// </summary>
        /// <param name="oArg">Аргумент разного типа, который будет расположен как аргумент javascript</param>
        public static string GetArgsStringClear(object oArg)
        {
            if (oArg == null)
            {
                return "null";
            }
            else if (oArg is string)
            {
                string sArg = oArg as string;
                // Unlike GetArgsString, double quotes are left as they are. Only backslash, single
                // quote and line breaks are escaped.
                return "\'" + sArg.Replace("\\", "\\\\").Replace("\'", "\\\'").Replace("\r", "\\r").Replace("\n", "\\n") + "\'";
            }
            else
            {
                // Values that are not strings follow the same rules as GetArgsString.
                return GetArgsString(oArg);
            }
        }
        /// <summary>
        /// Проверка значения на целое число (собраны все известные в .Net Framework 4.8 целочисленные типы данных)
        /// </summary>
        /// <param name="o">Проверяемый объект</param>
        private static bool IsIntegerNumber(object o)
        {
            // Char is not in this list, so a char is written as a quoted string.
            switch (Type.GetTypeCode(o.GetType()))
            {
                case TypeCode.Int32:
                case TypeCode.Int16:
                case TypeCode.Int64:
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.UInt16:
                case TypeCode.UInt32:
                case TypeCode.UInt64:
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Проверка значения на вещественное число (собраны все известные в .Net Framework 4.8 вещественные типы данных)
        /// </summary>
        /// <param name="o">Проверяемый объект</param>
        private static bool IsFloatNumber(object o)
        {
            switch (Type.GetTypeCode(o.GetType()))
            {
                // Decimal is also written as a JavaScript number, so digits beyond double
                // precision are lost in the page.
                case TypeCode.Decimal:
                case TypeCode.Single:
                case TypeCode.Double:
                    return true;
            }
            return false;
        }
    }
}
