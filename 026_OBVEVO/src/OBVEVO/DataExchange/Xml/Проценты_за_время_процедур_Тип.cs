/*
 * XML-serialisable interest record holding a Реестр_Тип, an integer rate, a Период_Тип accrual
 * period, an amount and a text, with C# names mapped onto Russian element names. Every member has
 * a ShouldSerialize companion, so XmlSerializer writes only those that are set. The constructor
 * pre-creates the Реестр_Тип, which makes Реестр the only element present on a new instance.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Реестр_Тип))]
    public class Проценты_за_время_процедур_Тип
    {

        private Реестр_Тип реестрField;

        private int? ставкаField;

        private Период_Тип период_начисленияField;

        private decimal? суммаField;

        private string основанияField;

        public Проценты_за_время_процедур_Тип()
        {
            // Because of this, ShouldSerializeRegistry stays true until a caller sets Registry to
            // null. An empty Реестр element is written even when none of its three children is
            // set.
            реестрField = new Реестр_Тип();
        }

        [System.Xml.Serialization.XmlElementAttribute("Реестр")]
        public Реестр_Тип Registry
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

        /// <summary>
        /// Paired with ShouldSerializeRate: null leaves out Ставка, while 0 counts as a set value
        /// and is written.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Ставка")]
        public int? Rate
        {
            get
            {
                return this.ставкаField;
            }
            set
            {
                this.ставкаField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Период_начисления")]
        public Период_Тип AccrualPeriod
        {
            get
            {
                return период_начисленияField;
            }
            set
            {
                период_начисленияField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Сумма")]
        public decimal? Sum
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

        [System.Xml.Serialization.XmlElementAttribute("Основания")]
        public string Foundations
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

        /// <summary>
        /// IsNullOrEmpty means a spaces-only text is still written.
        /// </summary>
        public bool ShouldSerializeFoundations()
        {
            return (!string.IsNullOrEmpty(Foundations));            
        }

        public bool ShouldSerializeRate()
        {
            return Rate != null;
        }

        public bool ShouldSerializeAccrualPeriod()
        {
            return AccrualPeriod != null;

        }

        public bool ShouldSerializeSum()
        {
            return Sum != null;
        }

        public bool ShouldSerializeRegistry()
        {
            return Registry != null;
        }
    }

}
