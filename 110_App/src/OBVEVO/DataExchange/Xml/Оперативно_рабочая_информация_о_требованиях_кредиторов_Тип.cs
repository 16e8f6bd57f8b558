/*
 * Root model of the creditor-claims document, written under its XmlRoot name and namespace. String
 * elements are written only when non-empty, Кредиторы only when the array has items, and Должник
 * whenever it is not null. The date is held as a nullable DateTime and exposed to the serializer
 * as a string through XMLModelDateHelper. The file also holds the sender type used by
 * Документ_Тип.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Данные документа Оперативно-рабочая информация о включенных в реестр требованиях
    /// </summary>
    [Serializable]
    [XmlRoot("Оперативно_рабочая_информация_о_требованиях_кредиторов", Namespace = "myNamespace")]
    [XmlInclude(typeof(Должник_Тип))]
    [XmlInclude(typeof(Кредитор_Тип))]
    [XmlInclude(typeof(Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип))]
    public class Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип
    {
        /// <summary>
        /// Backing value for InformationOnDate; the string the serializer sees is recomputed from
        /// it on every read.
        /// </summary>
        private DateTime? _date;

        [XmlElement(ElementName = "Информация_на_дату")]
        public string InformationOnDate 
        {
            get => XMLModelDateHelper.GetDateString(_date);
            set => _date = XMLModelDateHelper.SetDate(value);
        }

        [XmlElement(ElementName = "Схема")]
        public string Schema { get; set; }

        [XmlElement(ElementName = "Должник")]
        public Должник_Тип Debtor { get; set; }

        [XmlElement(ElementName = "Номер_судебного_дела")]
        public string Casenumber { get; set; }

        [XmlElement(ElementName = "Тип_процедуры")]
        public string ProcedureType { get; set; }

        [XmlElement(ElementName = "Особенности")]
        public string Features { get; set; }

        [XmlArray(ElementName = "Кредиторы")]
        [XmlArrayItem(ElementName = "Кредитор")]
        public Кредитор_Тип[] Creditors { get; set; }

        /// <summary>
        /// An empty or null creditor array drops the whole Кредиторы wrapper rather than writing an
        /// empty one.
        /// </summary>
        public bool ShouldSerializeCreditors() => Creditors != null && Creditors.Length > 0;

        public bool ShouldSerializeFeatures() => !string.IsNullOrEmpty(Features);

        public bool ShouldSerializeCasenumber() => !string.IsNullOrEmpty(Casenumber);

        public bool ShouldSerializeDebtor() => Debtor != null;
        
        public bool ShouldSerializeInformationOnDate() => !string.IsNullOrEmpty(InformationOnDate);

        public bool ShouldSerializeProcedureType() => !string.IsNullOrEmpty(ProcedureType);
        public bool ShouldSerializeSchema() => !string.IsNullOrEmpty(Schema);


    }

    /// <summary>
    /// Документ - организация - Тип2
    /// </summary>
    [Serializable]
    public class Документ_отправитель_Тип
    {
        /// <summary>
        /// наименование
        /// </summary>
        [XmlElement]
        public string Наименование { get; set; }

        /// <summary>
        /// огрн
        /// </summary>
        [XmlElement]
        public string ОГРН { get; set; }
    }

}
