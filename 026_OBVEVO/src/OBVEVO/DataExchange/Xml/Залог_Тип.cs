/*
 * Two XML-serialisable classes in which Залог_Тип nests a single Залог_предмет_Тип under the
 * element Предмет, next to a text and a nullable decimal. Both constructors fill every field with
 * a non-null default. As a result, a freshly built object serialises with its elements present
 * rather than omitted.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;


    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Залог_предмет_Тип))]

    public class Залог_Тип
    {
        private string основанияField;

        private decimal? размер_залогового_обеспеченияField;

        private Залог_предмет_Тип itemField;

        public Залог_Тип()
        {
            // An empty string rather than null, so an empty Основания element is still produced
            // when the caller never sets it.
            основанияField = string.Empty;

            // default(decimal) is 0, so the nullable starts as 0 rather than null and is written
            // as 0 unless a caller assigns null.
            размер_залогового_обеспеченияField = default(decimal);

            // Because Item starts non-null, ShouldSerializeItem returns true for a new instance;
            // only an explicit null drops the Предмет element.
            itemField = new Залог_предмет_Тип();
            
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Основания
        {
            get
            {
                return this.основанияField;
            }
            set
            {
                this.основанияField = value;
            }
        }


        [System.Xml.Serialization.XmlElementAttribute()]
        public decimal? Размер_залогового_обеспечения
        {
            get
            {
                return this.размер_залогового_обеспеченияField;
            }
            set
            {
                this.размер_залогового_обеспеченияField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Предмет")]
        public Залог_предмет_Тип Item
        {
            get
            {
                return this.itemField;
            }
            set
            {
                this.itemField = value;
            }
        }

        public bool ShouldSerializeItem()
        {
            return (this.itemField != null);
        }
    }


    [System.SerializableAttribute()]
    public class Залог_предмет_Тип
    {

        private string текстомField;

        public Залог_предмет_Тип()
        {
            this.текстомField = string.Empty;
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Текстом
        {
            get
            {
                return this.текстомField;
            }
            set
            {
                this.текстомField = value;
            }
        }
    }



}
