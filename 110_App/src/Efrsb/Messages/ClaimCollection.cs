/*
 * Define the XML shape of a numbered set of claims. ClaimCollection wraps an array of Claim2
 * items, and each claim carries a creditor, a Debt breakdown, optional sums and two coded entries.
 * ParticipantBase lists five participant subclasses with XmlInclude, so a Creditor element can
 * carry any of them; the serializer writes the concrete class through the XmlType name, for
 * example "Participants.Person.v1". All of these types only hold data. They compute nothing and
 * check nothing, so the values and their consistency are whatever the XML or the caller supplies.
 */
namespace Efrsb.Messages {
    
    /// <remarks/>
    public class ClaimCollection {
        
        /// <summary>
        /// Free-form string with no format check; a missing element leaves it null.
        /// </summary>
        private string numberField;
        
        /// <summary>
        /// Serialized as a "Demands" wrapper with one "Demand" child per claim. A null array leaves
        /// the wrapper out, while an empty array writes an empty wrapper and reads back as zero
        /// items.
        /// </summary>
        private Claim2[] claimsField;
        
        /// <remarks/>
        public string Number {
            get {
                return this.numberField;
            }
            set {
                this.numberField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute("Demands")]
        [System.Xml.Serialization.XmlArrayItemAttribute("Demand", typeof(Claim2))]
        public Claim2[] Claims {
            get { return this.claimsField; }
            set { this.claimsField = value; }
        }
    }
}

namespace App.Browsing {
    /// <remarks/>
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::App.Forms.CompanyParticipant))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::App.Forms.PersonParticipant))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::App.Forms.NonResidentCompanyParticipant))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::App.Forms.IndividualEntrepreneurParticipant))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::App.Forms.NonResidentPersonParticipant))]
    public class ParticipantBase : global::Efrsb.Messages.Participant {
    }
}

namespace App.Forms {
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("Participants.Company.v1")]
    public class CompanyParticipant : global::App.Browsing.ParticipantBase {
    }
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("Participants.IndividualEntrepreneur.v1")]
    public class IndividualEntrepreneurParticipant : global::App.Browsing.ParticipantBase {
    }
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("Participants.Person.v1")]
    public class PersonParticipant : global::App.Browsing.ParticipantBase {
    }
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("Participants.NonResidentPerson.v1")]
    public class NonResidentPersonParticipant : global::App.Browsing.ParticipantBase {
    }
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("Participants.NonResisentCompany.v1")]
    public class NonResidentCompanyParticipant : global::App.Browsing.ParticipantBase {
    }
}

namespace Efrsb.Messages {
    
    /// <remarks/>
    public class Claim2 {
        
        /// <summary>
        /// IsNullable=true: a null date is written as an xsi:nil element, so readers see the
        /// element even when no date is set.
        /// </summary>
        private System.Nullable<System.DateTime> dateRegisteredField;
        
        /// <summary>
        /// The declared type is the base class, so the serializer needs every concrete subclass
        /// registered through XmlInclude on ParticipantBase. A subclass that is not listed there
        /// cannot be serialized and makes the serializer throw.
        /// </summary>
        private global::App.Browsing.ParticipantBase creditorField;
        
        /// <summary>
        /// No element attribute, so the element name is DebtDetails, and a null value is omitted
        /// rather than written as nil.
        /// </summary>
        private Debt debtDetailsField;
        
        /// <summary>
        /// Nullable, so an unknown declared sum (xsi:nil) stays distinct from a declared sum of 0.
        /// </summary>
        private System.Nullable<decimal> sumDeclaredField;
        
        /// <summary>
        /// Plain text with no enum mapping, unlike Queue and Person, which parse their codes.
        /// </summary>
        private string statusField;
        
        /// <summary>
        /// A plain bool, so a claim read without an IsActive element is treated as inactive
        /// (false).
        /// </summary>
        private bool isActiveField;
        
        /// <summary>
        /// Written as nil when null; its Kind is parsed from Code into ItemKind on each read and is
        /// not serialized.
        /// </summary>
        private global::App.Browsing.QueueRecord queueField;
        
        /// <summary>
        /// Has no IsNullable setting, so a null Person is simply left out of the XML; its Kind maps
        /// Code to ResultCode.
        /// </summary>
        private global::App.Browsing.PersonRecord personField;
        
        /// <summary>
        /// Nullable like SumDeclared, so a missing pledge amount stays null rather than 0.
        /// </summary>
        private System.Nullable<decimal> pledgeSecuritySumField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("DateRegistered", IsNullable=true)]
        public System.Nullable<System.DateTime> DateRegistered {
            get {
                return this.dateRegisteredField;
            }
            set {
                this.dateRegisteredField = value;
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
        public Debt DebtDetails {
            get {
                return this.debtDetailsField;
            }
            set {
                this.debtDetailsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("SumDeclared", IsNullable=true)]
        public System.Nullable<decimal> SumDeclared {
            get {
                return this.sumDeclaredField;
            }
            set {
                this.sumDeclaredField = value;
            }
        }
        
        /// <remarks/>
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
            }
        }
        
        /// <remarks/>
        public bool IsActive {
            get {
                return this.isActiveField;
            }
            set {
                this.isActiveField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Queue", IsNullable=true)]
        public global::App.Browsing.QueueRecord Queue {
            get {
                return this.queueField;
            }
            set {
                this.queueField = value;
            }
        }
        
        /// <remarks/>
        public global::App.Browsing.PersonRecord Person {
            get {
                return this.personField;
            }
            set {
                this.personField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("PledgeSecuritySum", IsNullable=true)]
        public System.Nullable<decimal> PledgeSecuritySum {
            get {
                return this.pledgeSecuritySumField;
            }
            set {
                this.pledgeSecuritySumField = value;
            }
        }
    }
    
    /// <remarks/>
    public class Debt {
        
        /// <summary>
        /// MainDebt and FinancialSanctions are optional, while Total is always present. Nothing
        /// ties Total to the parts: with MainDebt 100 and FinancialSanctions 20, Total holds
        /// whatever was read or assigned, not necessarily 120.
        /// </summary>
        private System.Nullable<decimal> mainDebtField;
        
        private System.Nullable<decimal> financialSanctionsField;
        
        /// <summary>
        /// Non-nullable, so an absent Total element deserializes as 0.
        /// </summary>
        private decimal totalField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("MainDebt", IsNullable=true)]
        public System.Nullable<decimal> MainDebt {
            get {
                return this.mainDebtField;
            }
            set {
                this.mainDebtField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("FinancialSanctions", IsNullable=true)]
        public System.Nullable<decimal> FinancialSanctions {
            get {
                return this.financialSanctionsField;
            }
            set {
                this.financialSanctionsField = value;
            }
        }
        
        /// <remarks/>
        public decimal Total {
            get {
                return this.totalField;
            }
            set {
                this.totalField = value;
            }
        }
    }
}
