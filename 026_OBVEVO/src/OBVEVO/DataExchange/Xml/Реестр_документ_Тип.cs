/*
 * XML-serialisable registry entry holding a date and a basis text. The date is stored typed and
 * passed through XMLModelDateHelper in the string property Дата.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System;
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    public class Реестр_документ_Тип
    {
        /// <summary>
        /// NonSerialized affects only runtime formatter serialization. XmlSerializer does not read
        /// private fields and reaches the date through Дата.
        /// </summary>
        [NonSerialized]
        private System.DateTime? датаField;

        private string основаниеField;

        /// <summary>
        /// IsNullable = true makes a null string appear as an element marked xsi:nil instead of
        /// being omitted, so Дата is present in every Реестр_документ_Тип that is written.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable = true)]
        public string Дата
        {
            get
            {
                return XMLModelDateHelper.GetDateString(this.датаField);
            }
            set
            {
                this.датаField = XMLModelDateHelper.SetDate(value);
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Основание
        {
            get
            {
                return this.основаниеField;
            }
            set
            {
                this.основаниеField = value;
            }
        }
    }

}
