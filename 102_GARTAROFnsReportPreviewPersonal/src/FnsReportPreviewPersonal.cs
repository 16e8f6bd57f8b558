namespace GARTARO.FnsReportPreviewPersonal {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвОценИмущ {
        
        private object itemField;
        
        private string датаОтчField;
        
        private string номерОтчField;
        
        private decimal расходОценField;
        
        private bool расходОценFieldSpecified;
        
        private string датаПублField;
        
        private string датаЗаклField;
        
        private string номЗаклField;
        
        private string сутьЗаклField;
        
        private string наимОргField;
        
        private string иННОргField;
        
        private string номЗаклОргField;
        
        private string датаОргField;
        
        private string сутьОргField;

        [System.Xml.Serialization.XmlElementAttribute("СвОценФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвОценЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаОтч {
            get {
                return this.датаОтчField;
            }
            set {
                this.датаОтчField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомерОтч {
            get {
                return this.номерОтчField;
            }
            set {
                this.номерОтчField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal РасходОцен {
            get {
                return this.расходОценField;
            }
            set {
                this.расходОценField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool РасходОценSpecified {
            get {
                return this.расходОценFieldSpecified;
            }
            set {
                this.расходОценFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПубл {
            get {
                return this.датаПублField;
            }
            set {
                this.датаПублField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаЗакл {
            get {
                return this.датаЗаклField;
            }
            set {
                this.датаЗаклField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомЗакл {
            get {
                return this.номЗаклField;
            }
            set {
                this.номЗаклField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string СутьЗакл {
            get {
                return this.сутьЗаклField;
            }
            set {
                this.сутьЗаклField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НаимОрг {
            get {
                return this.наимОргField;
            }
            set {
                this.наимОргField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ИННОрг {
            get {
                return this.иННОргField;
            }
            set {
                this.иННОргField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомЗаклОрг {
            get {
                return this.номЗаклОргField;
            }
            set {
                this.номЗаклОргField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаОрг {
            get {
                return this.датаОргField;
            }
            set {
                this.датаОргField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string СутьОрг {
            get {
                return this.сутьОргField;
            }
            set {
                this.сутьОргField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвХодРеал {
        
        private string наимРеалИмField;
        
        private object itemField;
        
        private string номерДогField;
        
        private string датаДогField;
        
        private decimal суммДогField;

        /// <remarks/>
        public string НаимРеалИм {
            get {
                return this.наимРеалИмField;
            }
            set {
                this.наимРеалИмField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("СвПокФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвПокЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомерДог {
            get {
                return this.номерДогField;
            }
            set {
                this.номерДогField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаДог {
            get {
                return this.датаДогField;
            }
            set {
                this.датаДогField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммДог {
            get {
                return this.суммДогField;
            }
            set {
                this.суммДогField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвРазмДенСр {
        
        private object itemField;
        
        private string свИсточField;
        
        private decimal суммПостField;
        
        private string датаПостField;

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("СвКонтрАгФЛ", typeof(СвФЛТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвКонтрАгЮЛ", typeof(СвЮЛТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string СвИсточ {
            get {
                return this.свИсточField;
            }
            set {
                this.свИсточField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммПост {
            get {
                return this.суммПостField;
            }
            set {
                this.суммПостField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПост {
            get {
                return this.датаПостField;
            }
            set {
                this.датаПостField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвВзысЗадол {
        
        private object itemField;
        
        private decimal суммЗадолField;
        
        private string долОбщЗадField;
        
        private decimal суммУдЗадField;
        
        private bool суммУдЗадFieldSpecified;
        
        private string датаНапрЗвField;
        
        private string датаНапрПрField;
        
        private ФайлДокументОтчетАУСвВзысЗадолРезРасИскЗв резРасИскЗвField;
        
        private bool резРасИскЗвFieldSpecified;
        
        private decimal отказУдовлField;
        
        private bool отказУдовлFieldSpecified;
        
        private decimal срВзысField;
        
        private bool срВзысFieldSpecified;
        
        private decimal срДобПорField;
        
        private bool срДобПорFieldSpecified;
        
        private string номПрикField;
        
        private string датаПрикField;
        
        private decimal суммСписField;
        
        private bool суммСписFieldSpecified;
        
        private decimal срВзысВсегоField;
        
        private bool срВзысВсегоFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("СвДебФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвДебЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммЗадол {
            get {
                return this.суммЗадолField;
            }
            set {
                this.суммЗадолField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string ДолОбщЗад {
            get {
                return this.долОбщЗадField;
            }
            set {
                this.долОбщЗадField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммУдЗад {
            get {
                return this.суммУдЗадField;
            }
            set {
                this.суммУдЗадField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СуммУдЗадSpecified {
            get {
                return this.суммУдЗадFieldSpecified;
            }
            set {
                this.суммУдЗадFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаНапрЗв {
            get {
                return this.датаНапрЗвField;
            }
            set {
                this.датаНапрЗвField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаНапрПр {
            get {
                return this.датаНапрПрField;
            }
            set {
                this.датаНапрПрField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвВзысЗадолРезРасИскЗв РезРасИскЗв {
            get {
                return this.резРасИскЗвField;
            }
            set {
                this.резРасИскЗвField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool РезРасИскЗвSpecified {
            get {
                return this.резРасИскЗвFieldSpecified;
            }
            set {
                this.резРасИскЗвFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal ОтказУдовл {
            get {
                return this.отказУдовлField;
            }
            set {
                this.отказУдовлField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ОтказУдовлSpecified {
            get {
                return this.отказУдовлFieldSpecified;
            }
            set {
                this.отказУдовлFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СрВзыс {
            get {
                return this.срВзысField;
            }
            set {
                this.срВзысField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СрВзысSpecified {
            get {
                return this.срВзысFieldSpecified;
            }
            set {
                this.срВзысFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СрДобПор {
            get {
                return this.срДобПорField;
            }
            set {
                this.срДобПорField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СрДобПорSpecified {
            get {
                return this.срДобПорFieldSpecified;
            }
            set {
                this.срДобПорFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомПрик {
            get {
                return this.номПрикField;
            }
            set {
                this.номПрикField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПрик {
            get {
                return this.датаПрикField;
            }
            set {
                this.датаПрикField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммСпис {
            get {
                return this.суммСписField;
            }
            set {
                this.суммСписField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СуммСписSpecified {
            get {
                return this.суммСписFieldSpecified;
            }
            set {
                this.суммСписFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СрВзысВсего {
            get {
                return this.срВзысВсегоField;
            }
            set {
                this.срВзысВсегоField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СрВзысВсегоSpecified {
            get {
                return this.срВзысВсегоFieldSpecified;
            }
            set {
                this.срВзысВсегоFieldSpecified = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУМерОбСохр {
        
        private string резПринМерField;
        
        private string сутьМерField;
        
        private ФайлДокументОтчетАУМерОбСохрТипМер типМерField;
        
        private bool типМерFieldSpecified;
        
        private string датаПринМерField;
        
        private string датаСудАктField;

        /// <remarks/>
        public string РезПринМер {
            get {
                return this.резПринМерField;
            }
            set {
                this.резПринМерField = value;
            }
        }
        
        /// <remarks/>
        public string СутьМер {
            get {
                return this.сутьМерField;
            }
            set {
                this.сутьМерField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУМерОбСохрТипМер ТипМер {
            get {
                return this.типМерField;
            }
            set {
                this.типМерField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ТипМерSpecified {
            get {
                return this.типМерFieldSpecified;
            }
            set {
                this.типМерFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПринМер {
            get {
                return this.датаПринМерField;
            }
            set {
                this.датаПринМерField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаСудАкт {
            get {
                return this.датаСудАктField;
            }
            set {
                this.датаСудАктField = value;
            }
        }
    }
}
