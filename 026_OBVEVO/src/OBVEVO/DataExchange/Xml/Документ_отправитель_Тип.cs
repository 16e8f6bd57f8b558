/*
 * Plain XML-serialisable holder of the two string elements Наименование and ОГРН, each a
 * pass-through to its private field. Unlike Должник_Тип, it has no ShouldSerialize methods, so
 * XmlSerializer's own defaults decide how null or blank values are written.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    public class Документ_отправитель_Тип
    {

        private string наименованиеField;

        private string оГРНField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Наименование
        {
            get
            {
                return this.наименованиеField;
            }
            set
            {
                this.наименованиеField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string ОГРН
        {
            get
            {
                return this.оГРНField;
            }
            set
            {
                this.оГРНField = value;
            }
        }
    }

}
