using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.Text;

namespace evrono.Classes.Helpers
{
    public static class XmlHelper
    {
        /// <summary>
        /// Сериализация объекта в XML-строку (UTF-8, нет декларации XML)
        /// </summary>
        /// <typeparam name="T">Тип объекта</typeparam>
        /// <param name="obj">Экземпляр объекта</param>
        /// <returns>XML-представление</returns>
        /// <exception cref="ArgumentNullException">Если obj == null</exception>
        public static string SerializeToXmlString<T>(T obj)
        {
            if (obj == null)
                throw new ArgumentNullException(nameof(obj));

            // Создаём сериализатор для типа T
            var serializer = new XmlSerializer(typeof(T));

            // Настройки XmlWriter: без декларации XML, с нужной кодировкой
            var settings = new XmlWriterSettings
            {
                Encoding = new UTF8Encoding(false), // UTF-8 без BOM
                Indent = true, // отступы (можно поставить false для компактности)
                OmitXmlDeclaration = true // убираем <?xml ... ?>
            };

            // Используем StringWriter с явной кодировкой
            var sw = new StringWriterWithEncoding(Encoding.UTF8);
            using (var xw = XmlWriter.Create(sw, settings))
            {
                serializer.Serialize(xw, obj);
            }

            return sw.ToString();
        }

        /// <summary>
        /// Десериализация XML-строки в объект
        /// </summary>
        /// <typeparam name="T">Тип объекта</typeparam>
        /// <param name="xml">XML-строка</param>
        /// <returns>Восстановленный объект</returns>
        /// <exception cref="ArgumentException">Если XML пуст</exception>
        /// <exception cref="InvalidOperationException">Если XML повреждён</exception>
        public static T DeserializeFromXmlString<T>(string xml)
        {
            if (string.IsNullOrWhiteSpace(xml))
                throw new ArgumentException("Пустая XML строка.", nameof(xml));

            var serializer = new XmlSerializer(typeof(T));

            using (StringReader reader = new StringReader(xml))
            {
                return (T)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Вспомогательный класс: StringWriter с заданной кодировкой
        /// </summary>
        private class StringWriterWithEncoding : StringWriter
        {
            private readonly Encoding _encoding;
            public StringWriterWithEncoding(Encoding encoding)
            {
                _encoding = encoding;
            }
            public override Encoding Encoding => _encoding;
        }
    }
}
