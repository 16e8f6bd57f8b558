/*
 * XML model for one claim. English-named C# properties map to Russian element names through
 * XmlElement and XmlArray attributes, each backed by a private field, and the date is kept as a
 * nullable DateTime behind a string property. XmlSerializer finds the ShouldSerialize methods by
 * name and calls them to decide whether each optional element is written, so absent values produce
 * no element rather than an empty one. Renaming a property without renaming its ShouldSerialize
 * method silently drops that check.
 */
namespace OBVEVO.DataExchange.Xml {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    
    
    /// <summary>
    /// XmlInclude registers these six types with any XmlSerializer created for this type.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Реестр_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Основания_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Погашение_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Залог_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Документ_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Проценты_за_время_процедур_Тип))]
    public class Требование_Тип {
        
        /// <summary>
        /// Parsed date behind CreationDate. A null value means no Дата_возникновения element.
        /// </summary>
        private System.Nullable<System.DateTime> дата_возникновенияField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private System.Guid idField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string очередьField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Реестр_Тип реестрField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private System.Nullable<decimal> размерField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string вид_обязательстваField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Основания_Тип основанияField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Погашение_Тип[] погашенияField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Проценты_за_время_процедур_Тип[] список_процентов_за_время_процедурField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Залог_Тип[] залоговые_обязательстваField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Документ_Тип[] документыField;
        
        /// <summary>
        /// Always written, because a Guid cannot be null and there is no ShouldSerializeClaimId. An
        /// unset id appears as the empty Guid.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("AMA_ID_требования")]
        public System.Guid ClaimId {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("Очередь")]
        public string Queue {
            get {
                return this.очередьField;
            }
            set {
                this.очередьField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("Реестр")]
        public Реестр_Тип Registry {
            get {
                return this.реестрField;
            }
            set {
                this.реестрField = value;
            }
        }
        
        /// <summary>
        /// String view over the date field through XMLModelDateHelper. The setter throws
        /// FormatException on a string that is not in day.month.year form.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Дата_возникновения")]
        public string CreationDate {
            get {
                return OBVEVO.DataExchange.Xml.XMLModelDateHelper.GetDateString(this.дата_возникновенияField);
            }
            set {
                this.дата_возникновенияField = OBVEVO.DataExchange.Xml.XMLModelDateHelper.SetDate(value);
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("Размер")]
        public System.Nullable<decimal> ClaimSum {
            get {
                return this.размерField;
            }
            set {
                this.размерField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("Вид_обязательства")]
        public string ObligationType {
            get {
                return this.вид_обязательстваField;
            }
            set {
                this.вид_обязательстваField = value;
            }
        }
        
        /// <summary>
        /// There is no ShouldSerialize method for this property, so it is left out only when null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute()]
        public Основания_Тип Основания {
            get {
                return this.основанияField;
            }
            set {
                this.основанияField = value;
            }
        }
        
        /// <summary>
        /// IsNullable=false omits the element when the array is null, and
        /// ShouldSerializeClaimHistories also omits it when the array is empty.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute("Погашения", IsNullable=false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Погашение", IsNullable=false)]
        public Погашение_Тип[] ClaimHistories {
            get {
                return this.погашенияField;
            }
            set {
                this.погашенияField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayAttribute("Список_процентов_за_время_процедур", IsNullable=false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Проценты_за_время_процедур", IsNullable=false)]
        public Проценты_за_время_процедур_Тип[] PercentsWhileProcedure {
            get {
                return this.список_процентов_за_время_процедурField;
            }
            set {
                this.список_процентов_за_время_процедурField = value;
            }
        }
        
        /// <summary>
        /// An empty array here is still written as an empty Залоговые_обязательства element,
        /// because ShouldSerializeClaimPawns checks only for null.
        /// Список_процентов_за_время_процедур behaves the same, unlike Погашения and Документы.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute("Залоговые_обязательства")]
        [System.Xml.Serialization.XmlArrayItemAttribute("Залог", IsNullable=false)]
        public Залог_Тип[] ClaimPawns {
            get {
                return this.залоговые_обязательстваField;
            }
            set {
                this.залоговые_обязательстваField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayAttribute("Документы", IsNullable=false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Документ", IsNullable=false)]
        public Документ_Тип[] Documents {
            get {
                return this.документыField;
            }
            set {
                this.документыField = value;
            }
        }
        
        /// <summary>
        /// A null or zero-length array produces no Документы element.
        /// </summary>
        public bool ShouldSerializeDocuments() {
            return Documents != null && Documents.Length != 0;
        }
        
        public bool ShouldSerializeClaimPawns() {
            return ClaimPawns != null;
        }
        
        public bool ShouldSerializeClaimHistories() {
            return ClaimHistories != null && ClaimHistories.Length != 0;
        }
        
        /// <summary>
        /// Null and empty strings are both skipped, so Очередь never appears empty.
        /// Вид_обязательства follows the same rule below.
        /// </summary>
        public bool ShouldSerializeQueue() {
            return !string.IsNullOrEmpty(Queue);
        }
        
        public bool ShouldSerializeRegistry() {
            return Registry != null;
        }
        
        /// <summary>
        /// A null amount leaves Размер out, but zero is still written.
        /// </summary>
        public bool ShouldSerializeClaimSum() {
            return ClaimSum.HasValue;
        }
        
        public bool ShouldSerializeObligationType() {
            return !string.IsNullOrEmpty(ObligationType);
        }
        
        /// <summary>
        /// Calls the getter, which formats the date, so the element is written exactly when a date
        /// is stored.
        /// </summary>
        public bool ShouldSerializeCreationDate() {
            return !string.IsNullOrEmpty(CreationDate);
        }
        
        public bool ShouldSerializePercentsWhileProcedure() {
            return PercentsWhileProcedure != null;
        }
    }
}
