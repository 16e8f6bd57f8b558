/*
 * Declares serializable claim and person types for the XML models, plus a date helper they share.
 * Требование_Тип maps its properties to Russian element names. XmlSerializer calls its
 * ShouldSerialize methods by naming convention, and they drop elements that are null or empty.
 * XMLModelDateHelper converts between nullable DateTime fields and the day.month.year text that
 * the date properties expose.
 */
namespace OBVEVO.CaseBook.Xml {
    using System.Xml.Serialization;

    /// <summary>
    /// XmlInclude registers the listed types with any XmlSerializer built for this type.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Реестр_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Основания_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Погашение_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Залог_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Документ_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Проценты_за_время_процедур_Тип))]
    public class Требование_Тип {
        private System.DateTime? dateField;

        [System.Xml.Serialization.XmlElementAttribute("AMA_ID_требования")]
        public System.Guid ClaimId {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute("Очередь")]
        public string Queue {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute("Реестр")]
        public Реестр_Тип Registry {
            get; set;
        }

        /// <summary>
        /// Backed by dateField. When no date is set the getter returns an empty string, never null,
        /// and ShouldSerializeCreationDate checks for that.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Дата_возникновения")]
        public string CreationDate {
            get {
                return XMLModelDateHelper.GetDateString(this.dateField);
            }
            set {
                this.dateField = XMLModelDateHelper.SetDate(value);
            }
        }


        [System.Xml.Serialization.XmlElementAttribute("Размер")]
        public decimal? ClaimSum {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute("Вид_обязательства")]
        public string ObligationType {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute]
        public Основания_Тип Основания {
            get; set;
        }

        [System.Xml.Serialization.XmlArrayAttribute("Погашения", IsNullable = false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Погашение", IsNullable = false)]
        public Погашение_Тип[] ClaimHistories {
            get; set;
        }

        [System.Xml.Serialization.XmlArrayAttribute("Список_процентов_за_время_процедур", IsNullable = false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Проценты_за_время_процедур", IsNullable = false)]
        public Проценты_за_время_процедур_Тип[] PercentsWhileProcedure {
            get; set;
        }

        [System.Xml.Serialization.XmlArrayAttribute("Залоговые_обязательства")]
        [System.Xml.Serialization.XmlArrayItemAttribute("Залог", IsNullable = false)]
        public Залог_Тип[] ClaimPawns {
            get; set;
        }

        [System.Xml.Serialization.XmlArrayAttribute("Документы", IsNullable = false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Документ", IsNullable = false)]
        public Документ_Тип[] Documents {
            get; set;
        }

        /// <summary>
        /// Documents and ClaimHistories are left out when null or empty. ClaimPawns and
        /// PercentsWhileProcedure are left out only when null, so an empty array of those still
        /// writes its wrapper element.
        /// </summary>
        public bool ShouldSerializeDocuments() {
            return Documents != null && Documents.Length > 0;
        }

        public bool ShouldSerializeClaimPawns() {
            return this.ClaimPawns != null;
        }

        public bool ShouldSerializeClaimHistories() {
            return ClaimHistories != null && ClaimHistories.Length > 0;
        }

        public bool ShouldSerializeQueue() {
            return !string.IsNullOrEmpty(Queue);
        }

        public bool ShouldSerializeRegistry() {
            return Registry != null;
        }

        /// <summary>
        /// A ClaimSum of zero is still written; only a missing sum is omitted.
        /// </summary>
        public bool ShouldSerializeClaimSum() {
            return ClaimSum != null;
        }

        public bool ShouldSerializeObligationType() {
            return !string.IsNullOrEmpty(ObligationType);
        }

        public bool ShouldSerializeCreationDate() {
            return !string.IsNullOrEmpty(CreationDate);
        }

        public bool ShouldSerializePercentsWhileProcedure() {
            return PercentsWhileProcedure != null;
        }
    }

    [System.SerializableAttribute()]
    public class Физическое_лицо_Тип {
        [System.Xml.Serialization.XmlElementAttribute]
        public string Имя {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute]
        public string Фамилия {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute]
        public string Отчество {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute("СНИЛС")]
        public string SNILS {
            get; set;
        }

        [System.Xml.Serialization.XmlElementAttribute("ИНН")]
        public string INN {
            get; set;
        }

        /// <summary>
        /// Trim(' ') removes only spaces, so a value made of spaces is omitted, while one holding a
        /// tab is still written.
        /// </summary>
        public bool ShouldSerializeINN() {
            if (this.INN == null) return false; 
            return !this.INN.Trim(' ').Equals(string.Empty);
        }

        public bool ShouldSerializeSNILS() {
            if (this.SNILS == null) return false;
            return !this.SNILS.Trim(' ').Equals(string.Empty);
        }
    }

    public class XMLModelDateHelper {
        /// <summary>
        /// Pads day and month to two digits but writes the year as is: day 5 and month 3 give
        /// "05.03." followed by the year.
        /// </summary>
        public static string GetDateString(System.DateTime? date) {
            return date == null
                       ? string.Empty
                       : string.Format("{0:00}.{1:00}.{2}", date.Value.Day, date.Value.Month, date.Value.Year);
        }

        /// <summary>
        /// Null or empty text gives null. Other text must match d.M.yyyy in the invariant culture
        /// or ParseExact throws a FormatException; one- and two-digit days and months both parse.
        /// </summary>
        public static System.DateTime? SetDate(string dateValue) {
            return string.IsNullOrEmpty(dateValue)
                       ? null
                       : (System.DateTime?)System.DateTime.ParseExact(dateValue, "d.M.yyyy", System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
