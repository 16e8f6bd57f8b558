namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AuctionBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeAuctionBankruptMessage))]
    public class AuctionBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> RequestEndDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RequestRulesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> RequestStartDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> TradeDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TradePlaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TradeTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AuctionMessagePriceType PriceTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AuctionMessageLot[] LotTableField;

        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> RequestEndDate {
            get {
                return this.RequestEndDateField;
            }
            set {
                if ((this.RequestEndDateField.Equals(value) != true)) {
                    this.RequestEndDateField = value;
                    this.RaisePropertyChanged("RequestEndDate");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RequestRules {
            get {
                return this.RequestRulesField;
            }
            set {
                if ((object.ReferenceEquals(this.RequestRulesField, value) != true)) {
                    this.RequestRulesField = value;
                    this.RaisePropertyChanged("RequestRules");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> RequestStartDate {
            get {
                return this.RequestStartDateField;
            }
            set {
                if ((this.RequestStartDateField.Equals(value) != true)) {
                    this.RequestStartDateField = value;
                    this.RaisePropertyChanged("RequestStartDate");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> TradeDate {
            get {
                return this.TradeDateField;
            }
            set {
                if ((this.TradeDateField.Equals(value) != true)) {
                    this.TradeDateField = value;
                    this.RaisePropertyChanged("TradeDate");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TradePlace {
            get {
                return this.TradePlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.TradePlaceField, value) != true)) {
                    this.TradePlaceField = value;
                    this.RaisePropertyChanged("TradePlace");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TradeType {
            get {
                return this.TradeTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.TradeTypeField, value) != true)) {
                    this.TradeTypeField = value;
                    this.RaisePropertyChanged("TradeType");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public AuctionMessagePriceType PriceType {
            get {
                return this.PriceTypeField;
            }
            set {
                if ((this.PriceTypeField.Equals(value) != true)) {
                    this.PriceTypeField = value;
                    this.RaisePropertyChanged("PriceType");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public AuctionMessageLot[] LotTable {
            get {
                return this.LotTableField;
            }
            set {
                if ((object.ReferenceEquals(this.LotTableField, value) != true)) {
                    this.LotTableField = value;
                    this.RaisePropertyChanged("LotTable");
                }
            }
        }
    }
}
