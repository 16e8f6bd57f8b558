/*
 * Reads settings from a fixed subkey under HKLM in the 32-bit registry view and converts them to
 * the caller's type. Each public method opens the subkey afresh through Open, and a missing value
 * or any exception yields a default instead of throwing. String values pass through Expand so
 * ${NAME} placeholders resolve from environment variables.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace valvinia.evrono.Classes
{
    /// <summary>
    /// Чтение настроек АБДО из системного реестра (HKLM).
    /// Переменные вида ${ROOT_PATH} в строковых значениях раскрываются.
    /// </summary>
    internal static class EvronoRegistry
    {
        private const string subkey = @"SOFTWARE\ООО_LORDATEC\evrono";

        private static RegistryKey Open()
        {
            // Because the 32-bit view is fixed, on 64-bit Windows the subkey is looked up in the
            // redirected 32-bit part of HKLM; a missing subkey comes back as null.
            using (RegistryKey rk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine,
                                                            RegistryView.Registry32))
            {
                return rk.OpenSubKey(subkey);
            }
        }

        private static string Expand(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return s;
            }

            // Rewrites ${NAME} as %NAME% for the standard expansion, e.g. "${TEMP}\in" becomes
            // "%TEMP%\in" and then the variable's value plus "\in"; names with no matching
            // variable stay as %NAME%.
            s = Regex.Replace(s, @"\$\{([^}]+)\}", "%$1%");
            return Environment.ExpandEnvironmentVariables(s);
        }

        /// <summary>
        /// Установлен ли АБДО — есть ли запись в реестре (раздел читается
        /// 32-битным представлением).
        /// </summary>
        public static bool IsJalrotraInstalled()
        {
            try
            {
                using (RegistryKey key = Open())
                {
                    return key != null;
                }
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Прочитать значение. Если запись отсутствует — вернуть def.
        /// </summary>
        public static T Get<T>(string name, T def = default(T))
        {
            try
            {
                using (RegistryKey key = Open())
                {
                    // A missing subkey also gives null here, so an absent key and an absent value
                    // both return def.
                    object value = key?.GetValue(name);
                    if (value == null)
                    {
                        return def;
                    }

                    Type t = typeof(T);
                    if (t == typeof(string))
                    {
                        string s = Convert.ToString(value);
                        // Blank strings count as missing and return def rather than an empty
                        // string.
                        return string.IsNullOrWhiteSpace(s) ? def : (T)(object)Expand(s);
                    }
                    if (t == typeof(bool))
                    {
                        string raw = Convert.ToString(value).Trim();
                        // Only "1" or "true" in any case give true; other text such as "yes" gives
                        // false, not def.
                        return (T)(object)(raw == "1" ||
                               string.Equals(raw, "true", StringComparison.OrdinalIgnoreCase));
                    }
                    if (t == typeof(int))
                    {
                        return (T)(object)Convert.ToInt32(value, CultureInfo.InvariantCulture);
                    }
                    // A value that cannot be converted throws, and the catch returns def.
                    return (T)Convert.ChangeType(value, t, CultureInfo.InvariantCulture);
                }
            }
            catch
            {
                return def;
            }
        }

        /// <summary>
        /// Путь обменной папки: exchangePath, иначе rootPath\exchange.
        /// </summary>
        public static string ExchangePath()
        {
            string exchange = Get<string>("exchangePath");
            if (!string.IsNullOrEmpty(exchange))
            {
                return exchange;
            }

            string root = Get<string>("rootPath");
            // The fallback turns rootPath "C:\Data" into "C:\Data\exchange"; with neither setting
            // present the result is null.
            return string.IsNullOrEmpty(root) ? null : System.IO.Path.Combine(root, "exchange");
        }
    }
}
