/*
 * QueueRecord and PersonRecord add a typed Kind view over the inherited Code string, and Receipt
 * is an XML-serializable record of a receipt date, a creditor, an amount and a note. None of these
 * types validate what they store.
 */
namespace App.Browsing {
    public class QueueRecord : global::Efrsb.Messages.CodedEntry {
        /// <summary>
        /// Kind is recomputed from Code on every read and is excluded from XML, so only Code and
        /// Description round-trip; a code matching no ItemKind name yields the enum's default
        /// value.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public global::Efrsb.Messages.ItemKind Kind {
            get { return this.ParseCode<global::Efrsb.Messages.ItemKind>(); } 
        }
    }

    public class PersonRecord : global::Efrsb.Messages.CodedEntry {
        /// <summary>
        /// Same pattern with ResultCode: the XML carries only the string code, and Kind is derived
        /// from it when read.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public global::Efrsb.Messages.ResultCode Kind {
            get { return this.ParseCode<global::Efrsb.Messages.ResultCode>(); }
        }
    }
}

namespace Efrsb.Messages {
    /// <remarks/>
    public class Receipt {
        
        /// <summary>
        /// IsNullable=true makes a null date serialize as an element marked xsi:nil instead of
        /// being left out.
        /// </summary>
        private System.Nullable<System.DateTime> dateReceivedField;
        
        /// <summary>
        /// Typed as ParticipantBase, so any registered participant subclass can be stored here and
        /// is written with its xsi:type name.
        /// </summary>
        private global::App.Browsing.ParticipantBase creditorField;
        
        /// <summary>
        /// Not nullable, so a receipt read without an Amount element holds 0.
        /// </summary>
        private decimal amountField;
        
        private string noteField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("DateReceived", IsNullable=true)]
        public System.Nullable<System.DateTime> DateReceived {
            get {
                return this.dateReceivedField;
            }
            set {
                this.dateReceivedField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Creditor", typeof(global::App.Browsing.ParticipantBase))]
        public global::App.Browsing.ParticipantBase Creditor {
            get {
                return this.creditorField;
            }
            set {
                this.creditorField = value;
            }
        }
        
        /// <remarks/>
        public decimal Amount {
            get {
                return this.amountField;
            }
            set {
                this.amountField = value;
            }
        }
        
        /// <remarks/>
        public string Note {
            get {
                return this.noteField;
            }
            set {
                this.noteField = value;
            }
        }
    }
}
