/*
 * XML serialization model for creditor claims, plus two helpers. Every date property keeps a
 * private DateTime? and converts through XMLModelDateHelper, so the XML always carries dd.MM.yyyy
 * text and an absent date becomes an empty string. XmlSerializer calls the ShouldSerializeX
 * methods to drop elements whose values are null, empty or unset. XmlFieldDescription collects
 * values by the suffix of an element path and formats them into one message after a prefix.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using System.Xml;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Plain name triple; null parts are left out of the XML.
    /// </summary>
    [Serializable]
    public class Руководитель_Организации_Тип
    {
        [XmlElement()]
        public string Имя { get; set; }

        [XmlElement()]
        public string Фамилия{ get; set; }

        [XmlElement()]
        public string Отчество { get; set; }
    }

    /// <summary>
    /// Setting Дата to "5.3.2021" stores 5 March 2021, and reading it back gives "05.03.2021".
    /// </summary>
    [Serializable]
    public class Основания_документ_Тип
    {
        private DateTime? _date;
        [XmlElement()]
        public string Вид { get; set; }

        [XmlElement()]
        public string Номер { get; set; }

        [XmlElement()]
        public string Дата
        {
            get
            {
                return XMLModelDateHelper.GetDateString(_date);
            }
            set
            {
                _date = XMLModelDateHelper.SetDate(value);
            }
        }
    }

    /// <summary>
    /// A null Документы array writes no Документы element. Items are wrapped as Документ elements.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Основания_документ_Тип))]
    public class Основания_Тип
    {
        [XmlElement()]
        public string Текстом { get; set; }
        [XmlArray("Документы")]
        [XmlArrayItem("Документ")]
        public Основания_документ_Тип[] Документы { get; set; }
    }

    /// <summary>
    /// The two dates are independent, and nothing checks that the start is before the end.
    /// </summary>
    [Serializable]
    public class Период_Тип
    {
        private DateTime? _beginDate;
        private DateTime? _endDate;
        [XmlElement()]
        public string Начало
        {
            get
            {
                return XMLModelDateHelper.GetDateString(_beginDate);
            }
            set
            {
                _beginDate = XMLModelDateHelper.SetDate(value);
            }
        }

        [XmlElement()]
        public string Окончание
        {
            get
            {
                return XMLModelDateHelper.GetDateString(_endDate);
            }
            set
            {
                _endDate = XMLModelDateHelper.SetDate(value);
            }
        }
    }

    /// <summary>
    /// Дата returns an empty string rather than null when unset, so an empty Дата element is still
    /// written.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Реестр_Тип))]
    public class Погашение_Тип
    {
        private DateTime? _date;
        [XmlElement()]
        public Реестр_Тип Реестр { get; set; }
        
        [XmlElement()]
        public string Дата
        {
            get
            {
                return XMLModelDateHelper.GetDateString(_date);
            }
            set
            {
                _date = XMLModelDateHelper.SetDate(value);
            }
        }

        [XmlElement()]
        public decimal? Сумма{ get; set; }

        [XmlElement()]
        public string Основания{ get; set; }
    }

    /// <summary>
    /// Every member except Registry is omitted when unset. The constructor gives Registry an empty
    /// value, so an empty Реестр element appears unless a caller sets it to null.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Реестр_Тип))]
    public class Проценты_за_время_процедур_Тип
    {
        [XmlElement("Реестр")]
        public Реестр_Тип Registry { get; set; }

        [XmlElement("Ставка")]
        public int? Rate { get; set; }

        [XmlElement("Период_начисления")]
        public Период_Тип AccrualPeriod { get; set; }
        [XmlElement("Сумма")]
        public decimal? Sum { get; set; }
        [XmlElement("Основания")]
        public string Foundations { get; set; }

        /// <summary>
        /// Also runs during deserialization, before any Реестр element replaces the default.
        /// </summary>
        public Проценты_за_время_процедур_Тип()
        {
            Registry = new Реестр_Тип();
        }

        public bool ShouldSerializeFoundations()
        {
            return !string.IsNullOrEmpty(Foundations);
        }

        public bool ShouldSerializeRate()
        {
            return Rate.HasValue;
        }

        public bool ShouldSerializeAccrualPeriod()
        {
            return AccrualPeriod != null;
        }

        public bool ShouldSerializeSum()
        {
            return Sum.HasValue;
        }

        public bool ShouldSerializeRegistry()
        {
            return Registry != null;
        }        
    }

    [Serializable]
    public class Реестр_документ_Тип
    {
        /// <summary>
        /// IsNullable has no visible effect because the getter never returns null; an unset date is
        /// written as an empty element.
        /// </summary>
        [XmlElement(IsNullable = true)]
        public string Дата
        {
            get
            {
                return XMLModelDateHelper.GetDateString(_date);
            }
            set
            {
                _date = XMLModelDateHelper.SetDate(value);
            }
        }
        [XmlElement()]
        public string Основание { get; set; }
        /// <summary>
        /// NonSerialized matters only to binary serialization under [Serializable]; XmlSerializer
        /// skips private fields anyway.
        /// </summary>
        [NonSerialized]
        private DateTime? _date;
    }

    /// <summary>
    /// Each of the three entries is omitted from the XML when null.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Реестр_документ_Тип))]
    public class Реестр_Тип
    {
        [XmlElement]
        public Реестр_документ_Тип Внесено { get; set; }

        [XmlElement]
        public Реестр_документ_Тип Внесено_за_реестр { get; set; }

        [XmlElement]
        public Реестр_документ_Тип Исключено { get; set; }
    }
    /// <summary>
    /// Property names are mapped to Russian element names through XmlElement and XmlArray. The
    /// XmlInclude list registers the nested types with the serializer.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Реестр_Тип))]
    [XmlInclude(typeof(Основания_Тип))]
    [XmlInclude(typeof(Погашение_Тип))]
    [XmlInclude(typeof(Залог_Тип))]
    [XmlInclude(typeof(Документ_Тип))]
    [XmlInclude(typeof(Проценты_за_время_процедур_Тип))]
    public class Требование_Тип
    {
        private DateTime? _date;

        [XmlElement("AMA_ID_требования")]
        public Guid ClaimId { get;  set; }

        [XmlElement("Очередь")]
        public string Queue{ get; set; }

        [XmlElement("Реестр")]
        public Реестр_Тип Registry { get; set; }

        [XmlElement("Дата_возникновения")]
        public string CreationDate
        {
            get
            {
                return XMLModelDateHelper.GetDateString(_date);
            }
            set
            {
                _date = XMLModelDateHelper.SetDate(value);
            }
        }
        [XmlElement("Размер")]
        public Decimal? ClaimSum { get; set; }
        [XmlElement("Вид_обязательства")]
        public string ObligationType { get; set; }
        /// <summary>
        /// Основания возникновения требования
        /// </summary>
        [XmlElement()]
        public Основания_Тип Основания{ get; set; }
        /// <summary>
        /// ClaimHistories is omitted when null or empty. ClaimPawns and PercentsWhileProcedure are
        /// omitted only when null, so an empty array still writes its outer element with no items.
        /// </summary>
        [XmlArray("Погашения", IsNullable = false)]
        [XmlArrayItem("Погашение", IsNullable =false)]
        public Погашение_Тип[] ClaimHistories{ get; set; }
        [XmlArray("Список_процентов_за_время_процедур", IsNullable = false)]
        [XmlArrayItem("Проценты_за_время_процедур", IsNullable = false)]
        public Проценты_за_время_процедур_Тип[] PercentsWhileProcedure { get; set; }
       
        [XmlArray("Залоговые_обязательства")]
        [XmlArrayItem("Залог", IsNullable = false)]
        public Залог_Тип[] ClaimPawns{ get; set; }


        /// <summary>
        /// Pairs with the Documents property declared at the end of the class.
        /// </summary>
        public bool ShouldSerializeDocuments()
        {
            return (Documents != null) && (Documents.Length != 0);
        }

        public bool ShouldSerializeClaimPawns()
        {
            return (ClaimPawns != null);
        }

        public bool ShouldSerializeClaimHistories()
        {
            return (ClaimHistories != null) && (ClaimHistories.Length != 0);
        }

        public bool ShouldSerializeQueue()
        {
            return !string.IsNullOrEmpty(Queue);
        }

        public bool ShouldSerializeRegistry()
        {
            return Registry != null;
        }

        public bool ShouldSerializeClaimSum()
        {
            return ClaimSum.HasValue;
        }

        public bool ShouldSerializeObligationType()
        {
            return !string.IsNullOrEmpty(ObligationType);
        }

        /// <summary>
        /// CreationDate is empty whenever no date is set, so Дата_возникновения is dropped in that
        /// case.
        /// </summary>
        public bool ShouldSerializeCreationDate()
        {
            return !string.IsNullOrEmpty(CreationDate);
        }

        public bool ShouldSerializePercentsWhileProcedure()
        {
            return PercentsWhileProcedure != null;
        }

        [XmlArray("Документы", IsNullable = false)]
        [XmlArrayItem("Документ",IsNullable = false)]
        public Документ_Тип[] Documents
        {
            get;
            set;
        }
    }
   /// <summary>
   /// INN and SNILS are dropped when null, empty or made only of spaces. Trim(' ') strips spaces
   /// only, so "   " is dropped but a tab counts as content.
   /// </summary>
   [Serializable]
    public class Физическое_лицо_Тип
    {
        [XmlElement()]
        public string Имя { get; set; }

        [XmlElement()]
        public string Фамилия { get; set; }

        [XmlElement()]
        public string Отчество { get; set; }

        [XmlElement("СНИЛС")]
        public string SNILS{ get; set; }

        [XmlElement("ИНН")]
        public string INN{ get; set; }

        public bool ShouldSerializeINN()
        {
            if (INN == null)
                return false;
            
            string sTemp = INN.Trim(' ');
            if (sTemp != string.Empty)
                return true;

            return false;
        }

        public bool ShouldSerializeSNILS()
        {
            if (SNILS == null)
                return false;

            string sTemp = SNILS.Trim(' ');

            if (sTemp != string.Empty)
                return true;

            return false;
        }
    }

    public class XMLModelDateHelper
    {
        /// <summary>
        /// Day and month are padded to two digits and the year is not padded: 5 March 2021 gives
        /// "05.03.2021", and null gives an empty string.
        /// </summary>
        public static string GetDateString(DateTime? date)
        {
            if (!date.HasValue)
            {
                return string.Empty;
            }
            else
            {
                return string.Format("{0:00}.{1:00}.{2}", date.Value.Day, date.Value.Month, date.Value.Year);
            }
        }

        /// <summary>
        /// Reads "05.03.2021" back in that fixed day.month.year order, whatever the culture. Invalid
        /// text throws FormatException, which then fails deserialization.
        /// </summary>
        public static DateTime? SetDate(string dateValue)
        {
            if (!string.IsNullOrEmpty(dateValue))
            {
                // The format "d.M.yyyy" accepts both padded and unpadded day and month, so
                // "05.03.2021" and "5.3.2021" give the same date.
                return DateTime.ParseExact(dateValue, "d.M.yyyy", System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                return null;
            }
        }
    }

    /// <summary>
    /// Callers register element names with format strings, fill values by path through ReadValue,
    /// and then build the message. Elements appear in the dictionary's enumeration order.
    /// </summary>
    internal class XmlFieldDescription
    {
        private string prefix;
        protected Dictionary<string, XmlFieldDescriptionElement> dataStorage = new Dictionary<string, XmlFieldDescriptionElement>();

        public XmlFieldDescription(string prefix)
        {
            this.prefix = prefix;
        }

        /// <summary>
        /// Adding an existing name replaces its format and resets its value to empty. Returns this
        /// so calls can be chained.
        /// </summary>
        public virtual XmlFieldDescription AddElement(string elementName, string format)
        {
            XmlFieldDescriptionElement element = new XmlFieldDescriptionElement
            {
                Name = elementName,
                Format = format,
                Value = string.Empty
            };

            if (dataStorage.ContainsKey(elementName))
                dataStorage[elementName] = element;
            else
                dataStorage.Add(elementName, element);

            return this;
        }

        /// <summary>
        /// With the default true, the first empty value throws InvalidOperationException. With
        /// false, an empty value is formatted through "{0}" and adds nothing. Example: prefix "P",
        /// element A with format " a={0}" and value "1", and element B empty give "P a=1".
        /// </summary>
        public virtual string GetDescriptionMessage(bool throwNullExceptions = true)
        {
            StringBuilder message = new StringBuilder();
            message.Append(prefix);
            foreach (XmlFieldDescriptionElement element in dataStorage.Values)
            {
                string value = element.Value;
                string format = !string.IsNullOrEmpty(value) ? element.Format : "{0}";
                if (throwNullExceptions && string.IsNullOrEmpty(value))
                    throw new InvalidOperationException();

                message.AppendFormat(format, element.Value);
            }
            return message.ToString();
        }

        public virtual void ReadValue(string path, string value)
        {
            // Takes the first registered key that ends the path. When two keys both match, such as
            // "Name" and "FirstName" for ".../FirstName", enumeration order decides which one gets
            // the value. A path matching no key is ignored.
            string key = dataStorage.Keys.FirstOrDefault(k => path.EndsWith(k));
            if (key != null)
            {
                dataStorage[key].Value = value;
            }
        }

        /// <summary>
        /// Value starts empty and stays empty until ReadValue matches this element's name.
        /// </summary>
        internal class XmlFieldDescriptionElement
        {
            public string Name { get; set; }

            public string Format { get; set; }

            public string Value { get; set; }
        }
    }
}
