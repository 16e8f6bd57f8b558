/*
 * Converts between JSON text and objects with DataContractJsonSerializer, using UTF-8 both ways.
 * ReadFromString trims the input and parses it into an instance of a data-contract class.
 * WriteToString serializes any value back to a string. Parse failures are logged, except for empty
 * input, and are thrown again to the caller.
 */
using System;
using System.IO;
using System.Text;
using System.Runtime.Serialization.Json;
using System.Linq;

namespace GARTARO.ServerLicense.Models
{
    public static class JsonFunctions
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(JsonFunctions));

        public static T ReadFromString<T>(string json) where T : class, new()
        {
            try
            {
                T result = new T();

                var ms = new MemoryStream(Encoding.UTF8.GetBytes(json.Trim()));

                // The serializer is built from the runtime type of a fresh instance, which for new
                // T() is T itself; ReadObject then replaces that instance.
                DataContractJsonSerializer serialize = new DataContractJsonSerializer(result.GetType());

                result = serialize.ReadObject(ms) as T;

                ms.Close();

                return (T)Convert.ChangeType(result, typeof(T));
            }
            catch (Exception ex)
            {
                // Empty input is not logged, but the exception still reaches the caller.
                if (json != String.Empty)
                {
                    log.ErrorFormat("Cервер лицензий: ошибка при разборе строки, {0}\r\n{1}", json, ex);
                }
                throw ex;
            }
        }


        public static string WriteToString<T>(T license)
        {
            MemoryStream stream_for_serialise = new MemoryStream();

            //Сериалиазция объекта
            DataContractJsonSerializer serializer_license = new DataContractJsonSerializer(typeof(T));

            serializer_license.WriteObject(stream_for_serialise, license);

            byte[] json_license = stream_for_serialise.ToArray();

            stream_for_serialise.Close();

            return Encoding.UTF8.GetString(json_license, 0, json_license.Length);
        }
    }
}
