/*
 * Root of the XML document. XmlRoot binds this class to the element
 * Оперативно_рабочая_информация_о_требованиях_кредиторов in the namespace myNamespace. It carries
 * a Должник_Тип and an array of Кредитор_Тип alongside several string fields. Each optional member
 * has a ShouldSerialize companion that XmlSerializer calls, so null or empty values leave their
 * elements out entirely. The date is stored as a nullable DateTime but exposed to the serializer
 * only as a string, converted through XMLModelDateHelper in both directions.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System;
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlRootAttribute("Оперативно_рабочая_информация_о_требованиях_кредиторов", Namespace = "myNamespace")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Должник_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Кредитор_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип))]
    public class Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип
    {
        /// <summary>
        /// Only this typed field holds the date. InformationOnDate has no storage of its own, so
        /// every read formats the field and every write parses the incoming string.
        /// </summary>
        private DateTime? informationOnDateField;

        private string схемаField;

        private Должник_Тип должникField;

        private string номер_судебного_делаField;

        private string тип_процедурыField;

        private string особенностиField;

        private Кредитор_Тип[] кредиторыField;

        [System.Xml.Serialization.XmlElementAttribute("Информация_на_дату")]
        public string InformationOnDate
        {
            get
            {
                return XMLModelDateHelper.GetDateString(this.informationOnDateField);
            }
            set
            {
                informationOnDateField = XMLModelDateHelper.SetDate(value);
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Схема")]
        public string Schema
        {
            get
            {
                return this.схемаField;
            }
            set
            {
                this.схемаField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Должник")]
        public Должник_Тип Debtor
        {
            get
            {
                return this.должникField;
            }
            set
            {
                this.должникField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Номер_судебного_дела")]
        public string Casenumber
        {
            get
            {
                return this.номер_судебного_делаField;
            }
            set
            {
                this.номер_судебного_делаField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Тип_процедуры")]
        public string ProcedureType
        {
            get
            {
                return this.тип_процедурыField;
            }
            set
            {
                this.тип_процедурыField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Особенности")]
        public string Features
        {
            get
            {
                return this.особенностиField;
            }
            set
            {
                this.особенностиField = value;
            }
        }

        /// <summary>
        /// Written as a Кредиторы wrapper with one Кредитор child per array entry. The content of
        /// each child is chosen by Кредитор_Тип's own ShouldSerialize methods.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute("Кредиторы")]
        [System.Xml.Serialization.XmlArrayItemAttribute("Кредитор")]
        public Кредитор_Тип[] Creditors
        {
            get
            {
                return this.кредиторыField;
            }
            set
            {
                this.кредиторыField = value;
            }
        }

        /// <summary>
        /// Null and zero-length arrays return false, so a document without creditors carries no
        /// empty Кредиторы wrapper.
        /// </summary>
        public bool ShouldSerializeCreditors()
        {
            if (Creditors == null) return false;
            if (Creditors.Length == 0) return false;

            return true;
        }

        public bool ShouldSerializeFeatures()
        {
            return !string.IsNullOrEmpty(Features);            
        }

        public bool ShouldSerializeCasenumber()
        {
            return !string.IsNullOrEmpty(Casenumber);
        }

        public bool ShouldSerializeDebtor()
        {
            return Debtor != null;
        }

        /// <summary>
        /// Calls the getter, so the decision rests on what XMLModelDateHelper.GetDateString returns
        /// for the stored value; a null or empty result drops Информация_на_дату.
        /// </summary>
        public bool ShouldSerializeInformationOnDate()
        {
            return !string.IsNullOrEmpty(InformationOnDate);
        }

        public bool ShouldSerializeProcedureType()
        {
            return !string.IsNullOrEmpty(ProcedureType);
        }

        public bool ShouldSerializeSchema()
        {
            return !string.IsNullOrEmpty(Schema);
        }
    }

}
