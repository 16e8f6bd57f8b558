using System;
using System.IO;
using System.Runtime.Serialization.Json;
using System.Text;

namespace GARTARO.License
{
    /// <summary>
    /// Вспомогательный класс для работы с сериализацией и десериализацией данных между объектом и строковым представлением в формате JSON.
    /// </summary>
    internal static class JsonFunctions
    {
        /// <summary>
        /// Прочитать данные из строки в формате JSON и заполнить объект
        /// </summary>
        /// <param name="json">Строка в формате JSON для сериализации</param>
        /// <returns></returns>
        public static T ReadFromString<T>(string json) where T : class, new()
        {
            try
            {
                var deserializeobject = new T();
                using (var ms = new MemoryStream(Encoding.UTF8.GetBytes(json.Trim())))
                {
                    var serializer = new DataContractJsonSerializer(deserializeobject.GetType());
                    var result = serializer.ReadObject(ms) as T;
                    ms.Close();
                    return (T)Convert.ChangeType((result as T), typeof(T));
                }
            }
            catch (Exception ex)
            {
                if (json != string.Empty)
                {
                    Console.WriteLine(StringTables.StringTable.GetString0(), json, ex);
                }
                throw ex;
            }
        }

        /// <summary>
        /// Перевести объект в строку в формате JSON
        /// </summary>
        /// <param name="license">объект лицензии для сериализации</param>
        /// <returns></returns>
        public static string WriteToString<T>(T license)
        {
            using (var ms = new MemoryStream())
            {
                var serializer = new DataContractJsonSerializer(typeof(T));
                serializer.WriteObject(ms, license);
                var json = ms.ToArray();
                ms.Close();
                return Encoding.UTF8.GetString(json, 0, json.Length);
            }
        }
    }
}
