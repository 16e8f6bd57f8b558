using System.Xml.Serialization;
using System.IO;

namespace GALRIRIX.Economic.Import.CSVTools
{
    /// <summary>
    /// Reader settings that are saved to and loaded from XML. All fields are public so
    /// XmlSerializer can write and read them.
    /// </summary>
    public struct CSVProperties
    {
        public char Delimiter;

        public string Encoding;
        public int StartWithLineNumber;
        public bool FloodDelimiter;
        public char EndString;
        public int WidthColumn;
        public bool WithDelimiter;

        /// <summary>
        /// A single serializer is built once for the type and shared by every read and write.
        /// </summary>
        static XmlSerializer Serializer = new XmlSerializer(typeof(CSVProperties));

        /// <summary>
        /// Чтение из XML файла настроек CSV файла
        /// </summary>
        /// <param name="fname">Имя файла настроек</param>
        /// <returns>Свойства CSV файла</returns>
        public static CSVProperties ReadFromXmlFile(string fname)
        {
            // A missing file and unreadable XML both give default settings: a null Encoding (so
            // the reader uses Encoding.Default), zero delimiter characters and line number 0.
            if (!File.Exists(fname))
                return new CSVProperties();

            using (StreamReader Source = new StreamReader(fname))
                try
                {
                    return (CSVProperties)Serializer.Deserialize(Source);
                }
                catch
                {
                    return new CSVProperties();
                }
        }

        /// <summary>
        /// Записывает в XML файл настройки свойства CSV
        /// </summary>
        /// <param name="fname">Имя XML файла</param>
        public void WriteToXmlFile(string fname)
        {
            using (StreamWriter Source = new StreamWriter(fname))
                Serializer.Serialize(Source, this);
        }
    }
}
