using System;
using System.Collections.Generic;
using System.Globalization;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Класс с вспомогательными методами для JavaScript.
    /// </summary>
    public class JavascriptCodeHelper
    {
        /// <summary>
        /// Получить JavaScript-код для вызова функции.
        /// </summary>
        /// <param name="funcName">Название функции.</param>
        /// <param name="oArgs">Параметры функции.</param>
        /// <returns>JavaScript-код с функцией.</returns>
        public static string GetJavascriptCode(string funcName, params object[] oArgs)
        {
            // Builds a call such as GetJavascriptCode("f", 1, "a") producing "f(1, 'a')".
            return $"{funcName}({GetArgsString(oArgs)})";
        }

        /// <summary>
        /// Получить строку со всеми параметрами функции, разделёнными между собой ", ", упакованная в кавычки для строк.
        /// </summary>
        /// <param name="oArgs">Параметры для типизации.</param>
        /// <returns>Необходимые строки.</returns>
        public static string GetArgsString(params object[] oArgs)
        {
            List<string> oStringArgs = new List<string>();
            foreach (object arg in oArgs)
            {
                if (arg == null)
                {
                    oStringArgs.Add("null");
                    continue;
                }

                if (arg is Boolean)
                {
                    // Lowercased because .NET prints "True" and JavaScript needs "true".
                    oStringArgs.Add(arg.ToString().ToLower());
                    continue;
                }

                if (IsIntegerNumber(arg))
                {
                    oStringArgs.Add(arg.ToString());
                    continue;
                }

                if (IsFloatNumber(arg))
                {
                    // Invariant culture keeps the decimal point, so 1.5 never becomes "1,5" under
                    // a comma locale.
                    oStringArgs.Add(string.Format(CultureInfo.InvariantCulture, "{0}", arg));
                    continue;
                }

                // Everything else becomes a single-quoted JS string; line breaks and quotes are
                // escaped so the literal cannot end early. Backslashes are escaped first.
                string oStr = arg.ToString()
                    .Replace("\\", "\\\\")
                    .Replace("\r", "\\r")
                    .Replace("\n", "\\n")
                    .Replace("\"", "\\\"")
                    .Replace("'", "\\'");
                oStringArgs.Add("'" + oStr + "'");
            }

            return String.Join(", ", oStringArgs);
        }

        /// <summary>
        /// Является ли переменная целым числом.
        /// </summary>
        /// <param name="o">Параметр для типизации.</param>
        /// <returns>True - это целое число.</returns>
        private static bool IsIntegerNumber(object o)
        {
            // Integers print as-is, with no quotes; char is not in the list and is quoted as a
            // string.
            TypeCode typeCode = Type.GetTypeCode(o.GetType());

            if (typeCode == TypeCode.Byte ||
                typeCode == TypeCode.Int16 ||
                typeCode == TypeCode.Int32 ||
                typeCode == TypeCode.Int64 ||
                typeCode == TypeCode.SByte ||
                typeCode == TypeCode.UInt16 ||
                typeCode == TypeCode.UInt32 ||
                typeCode == TypeCode.UInt64)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Является ли переменная десятичной дробью.
        /// </summary>
        /// <param name="o">Параметр для типизации</param>
        /// <returns>True - это десятичная дробью</returns>
        private static bool IsFloatNumber(object o)
        {
            TypeCode typeCode = Type.GetTypeCode(o.GetType());

            if (typeCode == TypeCode.Decimal ||
                typeCode == TypeCode.Double ||
                typeCode == TypeCode.Single)
            {
                return true;
            }

            return false;
        }
    }
}
