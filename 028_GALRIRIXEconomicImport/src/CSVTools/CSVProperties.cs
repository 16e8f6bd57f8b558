using System.Text;
using System.Xml.Serialization;
using System.IO;

namespace GALRIRIX.Economic.Import.CSVTools
{
    /// <summary>
    /// Свойства файла csv
    /// </summary>
    public struct CSVProperties
    {
        /// <summary>
        /// Тип разменика (;) (,)
        /// </summary>
        public char Delimiter;
        /// <summary>
        /// UTF-8 или 65001: UTF-8 или и т.д.
        /// </summary>
        public string Encoding;
        /// <summary>
        /// Старотовый номер строки
        /// </summary>
        public int StartWithLineNumber;
        /// <summary>
        /// Объединять ли идущие подряд разделители
        /// </summary>
        public bool FloodDelimiter;
        /// <summary>
        /// Тип разметки текста
        /// </summary>
        public char EndString;
        /// <summary>
        /// Ширина столбца
        /// </summary>
        public int WidthColumn;
        public bool WithDelimiter;

        /// <summary>
        /// One shared serializer is enough, since building an XmlSerializer for a type is costly.
        /// </summary>
        private static XmlSerializer S = new XmlSerializer(typeof(CSVProperties));

        public static CSVProperties ReadFromXmlFile(string fname)
        {
            // A missing file, or one that fails to deserialize, gives default values: delimiter
            // '\0', null encoding, 0 for the numbers.
            if (!File.Exists(fname)) return new CSVProperties();
            using (StreamReader r = new StreamReader(fname))
            {
                try
                {
                    return (CSVProperties)S.Deserialize(r);

                }
                catch { return new CSVProperties(); };
            }
          
        }

        /// <summary>
        /// Overwrites fname. All public fields are written, including the ones the dialog does not
        /// edit.
        /// </summary>
        public void WriteToXmlFile(string fname)
        {
            using (StreamWriter r = new StreamWriter(fname))
            {
                S.Serialize(r, this);
            }
          
        }
    }
}
