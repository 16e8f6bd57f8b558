/*
 * XML-serialisable period with a start date and an end date. Each is stored as a nullable DateTime
 * and exposed to XmlSerializer as a string, converted by XMLModelDateHelper when read and when
 * assigned.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;


    [System.SerializableAttribute()]
    public class Период_Тип
    {

        /// <summary>
        /// No order between Начало and Окончание is enforced; each can be set on its own.
        /// </summary>
        private System.DateTime? началоField;

        private System.DateTime? окончаниеField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Начало
        {
            get
            {
                return XMLModelDateHelper.GetDateString(this.началоField);
            }
            set
            {
                this.началоField = XMLModelDateHelper.SetDate(value);
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Окончание
        {
            get
            {
                return XMLModelDateHelper.GetDateString(this.окончаниеField);
            }
            set
            {
                this.окончаниеField = XMLModelDateHelper.SetDate(value);
            }
        }
    }

}
