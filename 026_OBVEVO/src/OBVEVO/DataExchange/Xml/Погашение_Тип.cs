/*
 * XML-serialisable repayment record combining a nested Реестр_Тип, a date, a nullable decimal
 * amount and a text. The date is stored typed and converted through XMLModelDateHelper in the Дата
 * property. No member has a ShouldSerialize companion, so whether null values are omitted depends
 * on XmlSerializer's defaults.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Реестр_Тип))]
    public class Погашение_Тип
    {

        /// <summary>
        /// No constructor creates it, so it remains null until assigned, unlike Registry in
        /// Проценты_за_время_процедур_Тип.
        /// </summary>
        private Реестр_Тип реестрField;

        private System.DateTime? датаField;

        /// <summary>
        /// Nullable, so an amount that was never set stays distinct from an explicit 0.
        /// </summary>
        private decimal? суммаField;

        private string основанияField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public Реестр_Тип Реестр
        {
            get
            {
                return this.реестрField;
            }
            set
            {
                this.реестрField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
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
        public decimal? Сумма
        {
            get
            {
                return this.суммаField;
            }
            set
            {
                this.суммаField = value;
            }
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
    }

}
