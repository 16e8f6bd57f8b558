using System;

namespace GALRIRIX.Interop.Application1C
{
    /// <summary>
    /// Набор вспомогательных функций
    /// </summary>
    public class TypesUtils
    {
        /// <summary>
        /// Конвертация double в bool
        /// </summary>
        /// <param name="value">значение</param>
        /// <returns>Возвращает болевское значение</returns>
        public static bool DoubleToBool(object value)
        {
            // Only a boxed double exactly equal to 1 gives true; an int 1 or a double 2 gives
            // false, and a null value throws.
            if (value.Equals((double)1)) return true;
            else return false;
        }

        /// <summary>
        /// Конвертация bool в double
        /// </summary>
        /// <param name="value">значение</param>
        /// <returns></returns>
        public static object BoolToDouble(bool value)
        {
            if (value) return (double)1;
            else return (double)0;
        }

        /// <summary>
        /// Конвертация массива аргументов
        /// </summary>
        /// <param name="args">Массив аргументов</param>
        /// <returns>Конвертированный массив аргументов</returns>
        public static object[] Convert(object[] args)
        {
            // The result has the same length and order as args; only bool elements are replaced,
            // each by a boxed double 1 or 0, and the others pass through unchanged.
            object[] return_arr = new object[args.Length];

            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] is bool)
                {
                    return_arr[i] = BoolToDouble((bool)args[i]);
                }
                else
                    return_arr[i] = args[i];
            }

            return return_arr;
        }
    }
}
