/*
 * Holds import settings as public fields and stores them as XML through one shared XmlSerializer.
 */
using System.IO;
using System.Xml.Serialization;

namespace App.Import2
{
    public struct ReaderOptions
    {
        public char Delimiter;

        public string EncodingName;

        public int RowCount;

        public bool CollapseDelimiters;

        public char Quote;

        public int FixedWidth;

        public bool Trimmed;

        /// <summary>
        /// A missing file or any deserialization failure gives default(ReaderOptions): null
        /// EncodingName, '\0' delimiter and quote, zero counts and false flags.
        /// </summary>
        public static ReaderOptions Load(string FileName)
        {
            if (!File.Exists(FileName))
            {
                return default(ReaderOptions);
            }
            using (StreamReader stream_reader = new StreamReader(FileName))
            {
                try
                {
                    return (ReaderOptions)Serializer.Deserialize(stream_reader);
                }
                catch
                {
                    return default(ReaderOptions);
                }
            }
        }

        /// <summary>
        /// Creates the file or overwrites an existing one.
        /// </summary>
        public void Save(string FileName)
        {
            using (StreamWriter textWriter = new StreamWriter(FileName))
            {
                Serializer.Serialize(textWriter, this);
            }
        }

        /// <summary>
        /// Built once for the struct type and shared by Load and Save.
        /// </summary>
        private static XmlSerializer Serializer = new XmlSerializer(typeof(ReaderOptions));
    }
}
