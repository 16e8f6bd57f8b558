using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace MIRENOR.App.Core.ArgStart
{
    static class ConsoleArgumentsParser
    {
        #region Public Methods

        /// <summary>
        /// Разбирает аргументы запуска для свойств объекта
        /// </summary>
        /// <param name="arguments">Аргументы запуска</param>
        /// <param name="destObj">Объект для установки свойств</param>
        public static void ParseToObjectByConsoleArgAttribute(string[] arguments, object destObj)
        {
            ThrowIfNoValidDestObj(destObj);
            ThrowIfNoConsoleArgAttribute(destObj);

            Dictionary<string, string> propByArgumentMapping = new Dictionary<string, string>();

            // The filter picks up public instance properties; properties without a setter still
            // pass it, and SetValue failures on them are swallowed later.
            foreach (PropertyInfo propInfo in destObj.GetType().GetProperties(BindingFlags.SetProperty | BindingFlags.Public | BindingFlags.Instance))
            {
                ConsoleArgAttribute consoleArgAttr = propInfo.GetCustomAttribute<ConsoleArgAttribute>();

                if (consoleArgAttr != null) // Публичные свойства с установщиком имеют этот атрибут
                {
                    // If two properties use the same key, the first one found keeps it.
                    if (!propByArgumentMapping.ContainsKey(consoleArgAttr.Key))
                    {
                        propByArgumentMapping.Add(consoleArgAttr.Key, propInfo.Name);

                    }
                }
            }

            ParseToObject(arguments, propByArgumentMapping, destObj);
        }

        /// <summary>
        /// Разбирает аргументы запуска для свойств объекта
        /// </summary>
        /// <param name="arguments">Аргументы запуска</param>
        /// <param name="propByArgumentMapping">Словарь соответствий свойств объекта и аргументов запуска</param>
        /// <param name="destObj">Объект для установки свойств</param>
        public static void ParseToObject(string[] arguments, IDictionary<string, string> propByArgumentMapping, object destObj)
        {
            ThrowIfNoValidDestObj(destObj);

            Dictionary<string, string> valuesFromArguments = ParseValuesFromArguments(arguments);

            PropertyInfo[] destProps = destObj.GetType()
           .GetProperties(BindingFlags.SetProperty | BindingFlags.Public | BindingFlags.Instance);

            Dictionary<string, PropertyInfo> destPropName_destPropInfo = new Dictionary<string, PropertyInfo>();
            foreach (PropertyInfo destProp in destProps)
            {
                if (!destPropName_destPropInfo.ContainsKey(destProp.Name))
                {
                    destPropName_destPropInfo.Add(destProp.Name, destProp);

                }
            }

            foreach (string key in valuesFromArguments.Keys)
            {
                if (propByArgumentMapping.ContainsKey(key))
                {
                    string destPropName = propByArgumentMapping[key];
                    if (destPropName_destPropInfo.ContainsKey(destPropName))
                    {
                        PropertyInfo destProp = destPropName_destPropInfo[destPropName];
                        // Conversion happens outside the try, so bool.Parse or another Parse
                        // throwing on bad text escapes to the caller.
                        object destValue = GetPropertyValue(destProp, valuesFromArguments[key]);

                        // Failed assignments are ignored, so a bad value leaves the property at
                        // its default.
                        try
                        {
                            destProp.SetValue(destObj, destValue);
                        }
                        catch
                        {

                        }

                    }

                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Проверяет, есть ли атрибут ConsoleArgAttribute хотя бы для одного свойства объекта. Если нет бросает исключение ArgumentException
        /// </summary>
        /// <param name="destObj">Объект для проверки</param>
        private static void ThrowIfNoConsoleArgAttribute(object destObj)
        {
            foreach (PropertyInfo propInfo in destObj.GetType().GetProperties())
            {
                if (propInfo.GetCustomAttribute<ConsoleArgAttribute>() != null)
                {
                    return;
                }
            }

            throw new ArgumentException("Хотя бы одно публичное свойство объекта destObj должно иметь атрибут ConsoleArgAttribute.");
        }

        /// <summary>
        /// Проверяет, что объект класс и обычный объект (не массив). Если объект не класс, бросает исключение InvalidOperationException
        /// </summary>
        /// <param name="destObj">Объект для проверки</param>
        private static void ThrowIfNoValidDestObj(object destObj)
        {
            // This checks typeof(object) and not destObj, so both conditions are constant and a
            // null destObj is not caught here.
            Type destType = typeof(object);
            if (destType.IsClass == false)
            {
                throw new InvalidOperationException("destObj должен быть классом.");
            }
            if (destType.IsArray == true)
            {
                throw new InvalidOperationException("destObj не должен быть массивом, а должен быть классом.");
            }
        }

        /// <summary>
        /// Разбирает коллекцию аругументов запуска приложения и формирует словарь ключ-значение
        /// </summary>
        /// <param name="arguments">Массив строк аргументов</param>
        private static Dictionary<string, string> ParseValuesFromArguments(string[] arguments)
        {
            Dictionary<string, string> dictParsedArgumentsValues =
                  new Dictionary<string, string>();

            bool assignNextArgVal = false;
            string nextArgVal = "";

            foreach (string argument in arguments)
            {
                if (argument == null) // Если есть неопределённые значения в массиве, пропускаем его
                {
                    continue;
                }
                // A "-key" takes the next non-null argument as its value; if that argument is
                // itself a key, the first key gets null and the new key is then handled below.
                if (assignNextArgVal)
                {
                    if (!dictParsedArgumentsValues.ContainsKey(nextArgVal))
                    {
                        string value = null;
                        // A value that starts with "-", such as a negative number, cannot be
                        // passed this way and is stored as null.
                        if (!argument.StartsWith("--") && !argument.StartsWith("-"))
                        {
                            value = argument;
                        }

                        dictParsedArgumentsValues.Add(nextArgVal, value);
                    }

                    nextArgVal = "";
                    assignNextArgVal = false;
                }

                if (argument.StartsWith("--"))
                {
                    nextArgVal = "";
                    assignNextArgVal = false;

                    FillKeyValueFromArgument(argument, dictParsedArgumentsValues);
                }
                else if (argument.StartsWith("-"))
                {
                    // A "-key" at the end of the list is never added, because no next argument
                    // arrives to store it.
                    nextArgVal = argument;
                    assignNextArgVal = true;
                }
            }

            return dictParsedArgumentsValues;
        }

        /// <summary>
        /// Заполняем пару ключ-значение из аругмента запуска
        /// </summary>
        /// <param name="argument">Аргумент запуска</param>
        /// <param name="keyValue">Словарь, в который нужно положить пару ключ-значение из аргумента запуска</param>
        private static void FillKeyValueFromArgument(string argument, IDictionary<string, string> keyValue)
        {
            if (argument == null)
            {
                throw new ArgumentNullException("argument");
            }

            if (keyValue == null)
            {
                throw new ArgumentNullException("keyValue");
            }

            int indexEq = argument.IndexOf('=');
            string arg = "";
            string val = null;

            if (indexEq != -1)
            {
                arg = argument.Substring(0, indexEq);
                // Only the first "=" separates key and value; e.g. "--a=b=c" gives key "--a" and
                // value "b=c".
                val = argument.Substring(indexEq + 1);
            }
            else
            {
                arg = argument;
            }

            if (!keyValue.ContainsKey(arg))
            {
                keyValue.Add(arg, val);
            }
        }

        /// <summary>
        /// Получает объект из строки с помощью вызова метода Parse у типа данных свойства, если метод определён в типе данных свойства
        /// </summary>
        /// <param name="prop">Свойство</param>
        /// <param name="strValue">Строковое значение</param>
        private static object GetPropertyValue(PropertyInfo prop, string strValue)
        {
            if (prop.PropertyType.Name.Equals(typeof(bool).Name))
            {
                if (strValue == null)
                {
                    // A flag with no value means true; e.g. "--change_archive" alone sets true and
                    // "--change_archive=false" sets false.
                    return true;
                }

                return bool.Parse(strValue);
            }
            else if (prop.PropertyType.Name.Equals(typeof(String).Name))
            {
                return strValue;
            }
            else if (prop.PropertyType.BaseType.Equals(typeof(ValueType)) && strValue != null)
            {
                //Проверка того, является ли свойство числовым типом
                var methodParse = prop.PropertyType
                    .GetMethods(BindingFlags.Public | BindingFlags.Static)
                    .FirstOrDefault(m => m.Name == "Parse");

                if (methodParse != null)
                {
                    return methodParse.Invoke(prop.PropertyType, new object[] { strValue });
                }
            }

            return null;
        }

        #endregion
    }
}
