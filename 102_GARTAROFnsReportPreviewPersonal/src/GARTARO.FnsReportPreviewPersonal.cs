namespace GARTARO.FnsReportPreviewPersonal {
    using System.Xml.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУИнфЖалоб {
        
        private string сутЖалобField;
        
        private object itemField;
        
        private string квалНарушField;
        
        private string наимОргField;
        
        private string номРешField;
        
        private string датаРешField;
        
        private string принРешField;
        
        private string свПересмField;
        
        public string СутЖалоб {
            get {
                return this.сутЖалобField;
            }
            set {
                this.сутЖалобField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("СвЗвФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвЗвЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string КвалНаруш {
            get {
                return this.квалНарушField;
            }
            set {
                this.квалНарушField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НаимОрг {
            get {
                return this.наимОргField;
            }
            set {
                this.наимОргField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомРеш {
            get {
                return this.номРешField;
            }
            set {
                this.номРешField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаРеш {
            get {
                return this.датаРешField;
            }
            set {
                this.датаРешField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ПринРеш {
            get {
                return this.принРешField;
            }
            set {
                this.принРешField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string СвПересм {
            get {
                return this.свПересмField;
            }
            set {
                this.свПересмField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУПривСпец {
        
        private object itemField;
        
        private string номДогField;
        
        private string датаДогField;
        
        private string датаОконField;
        
        private decimal суммВознагField;
        
        private string источОплField;
        
        [System.Xml.Serialization.XmlElementAttribute("СвСпецФЛ", typeof(СвФЛТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвСпецЮЛ", typeof(СвЮЛТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомДог {
            get {
                return this.номДогField;
            }
            set {
                this.номДогField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаДог {
            get {
                return this.датаДогField;
            }
            set {
                this.датаДогField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаОкон {
            get {
                return this.датаОконField;
            }
            set {
                this.датаОконField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммВознаг {
            get {
                return this.суммВознагField;
            }
            set {
                this.суммВознагField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ИсточОпл {
            get {
                return this.источОплField;
            }
            set {
                this.источОплField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвДелБанкр {
        
        private string наимАрбСудField;
        
        private string номерДелField;
        
        private string датаПринЗвField;
        
        private string датаПринАктField;
        
        private string датаВнесField;
        
        private string датаНазначField;
        
        private string датаЗаверField;
        
        private string датаПродField;
        
        private string оснПродField;
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НаимАрбСуд {
            get {
                return this.наимАрбСудField;
            }
            set {
                this.наимАрбСудField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомерДел {
            get {
                return this.номерДелField;
            }
            set {
                this.номерДелField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПринЗв {
            get {
                return this.датаПринЗвField;
            }
            set {
                this.датаПринЗвField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПринАкт {
            get {
                return this.датаПринАктField;
            }
            set {
                this.датаПринАктField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаВнес {
            get {
                return this.датаВнесField;
            }
            set {
                this.датаВнесField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаНазнач {
            get {
                return this.датаНазначField;
            }
            set {
                this.датаНазначField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаЗавер {
            get {
                return this.датаЗаверField;
            }
            set {
                this.датаЗаверField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПрод {
            get {
                return this.датаПродField;
            }
            set {
                this.датаПродField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ОснПрод {
            get {
                return this.оснПродField;
            }
            set {
                this.оснПродField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвДолж {
        
        private object itemField;

        public ФайлДокументОтчетАУСвДолж(object item)
        {
            itemField = item;
        }

        public ФайлДокументОтчетАУСвДолж()
        {
        }

        [System.Xml.Serialization.XmlElementAttribute("СвДолжФЛ", typeof(ФайлДокументОтчетАУСвДолжСвДолжФЛ))]
        [System.Xml.Serialization.XmlElementAttribute("СвДолжЮЛ", typeof(ФайлДокументОтчетАУСвДолжСвДолжЮЛ))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвДолжСвДолжФЛ {
        
        private ФИОТип фИОField;
        
        private СчетКартТип[] свСчетКартField;
        
        private string иННФЛField;
        
        private string сНИЛСField;
        
        private string адресРегField;
        
        public ФИОТип ФИО {
            get {
                return this.фИОField;
            }
            set {
                this.фИОField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("СвСчетКарт")]
        public СчетКартТип[] СвСчетКарт {
            get {
                return this.свСчетКартField;
            }
            set {
                this.свСчетКартField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ИННФЛ {
            get {
                return this.иННФЛField;
            }
            set {
                this.иННФЛField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string СНИЛС {
            get {
                return this.сНИЛСField;
            }
            set {
                this.сНИЛСField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string АдресРег {
            get {
                return this.адресРегField;
            }
            set {
                this.адресРегField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвИнвИмущ {
        
        private string наимИмущField;
        
        private ФайлДокументОтчетАУСвИнвИмущТипИмущ типИмущField;
        
        private ФайлДокументОтчетАУСвИнвИмущВидИмущ видИмущField;
        
        private decimal балСтВклField;

        private bool балСтВклFieldSpecified;

        private decimal рынСтВклField;

        private bool рынСтВклFieldSpecified;

        private decimal балСтИсклField;

        private bool балСтИсклFieldSpecified;

        private decimal рынСтИсклField;

        private bool рынСтИсклFieldSpecified;
        
        private ФайлДокументОтчетАУСвИнвИмущПрЗалог прЗалогField;
        
        public string НаимИмущ {
            get {
                return this.наимИмущField;
            }
            set {
                this.наимИмущField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвИнвИмущТипИмущ ТипИмущ {
            get {
                return this.типИмущField;
            }
            set {
                this.типИмущField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвИнвИмущВидИмущ ВидИмущ {
            get {
                return this.видИмущField;
            }
            set {
                this.видИмущField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal БалСтВкл {
            get {
                return this.балСтВклField;
            }
            set {
                this.балСтВклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool БалСтВклSpecified {
            get {
                return this.балСтВклFieldSpecified;
            }
            set {
                this.балСтВклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal РынСтВкл {
            get {
                return this.рынСтВклField;
            }
            set {
                this.рынСтВклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool РынСтВклSpecified {
            get {
                return this.рынСтВклFieldSpecified;
            }
            set {
                this.рынСтВклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal БалСтИскл {
            get {
                return this.балСтИсклField;
            }
            set {
                this.балСтИсклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool БалСтИсклSpecified {
            get {
                return this.балСтИсклFieldSpecified;
            }
            set {
                this.балСтИсклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal РынСтИскл {
            get {
                return this.рынСтИсклField;
            }
            set {
                this.рынСтИсклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool РынСтИсклSpecified {
            get {
                return this.рынСтИсклFieldSpecified;
            }
            set {
                this.рынСтИсклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвИнвИмущПрЗалог ПрЗалог {
            get {
                return this.прЗалогField;
            }
            set {
                this.прЗалогField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвОписИмущ {
        
        private string наимИмущField;

        private bool балСтВклFieldSpecified;

        private bool рынСтВклFieldSpecified;

        private bool балСтИсклFieldSpecified;

        private bool рынСтИсклFieldSpecified;

        private ФайлДокументОтчетАУСвОписИмущВидИмущ видИмущField;
        
        private decimal балСтВклField;
        
        private decimal рынСтВклField;
        
        private decimal балСтИсклField;
        
        private decimal рынСтИсклField;
        
        private ФайлДокументОтчетАУСвОписИмущПрЗалог прЗалогField;
        
        public string НаимИмущ {
            get {
                return this.наимИмущField;
            }
            set {
                this.наимИмущField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвОписИмущВидИмущ ВидИмущ {
            get {
                return this.видИмущField;
            }
            set {
                this.видИмущField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal БалСтВкл {
            get {
                return this.балСтВклField;
            }
            set {
                this.балСтВклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool БалСтВклSpecified {
            get {
                return this.балСтВклFieldSpecified;
            }
            set {
                this.балСтВклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal РынСтВкл {
            get {
                return this.рынСтВклField;
            }
            set {
                this.рынСтВклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool РынСтВклSpecified {
            get {
                return this.рынСтВклFieldSpecified;
            }
            set {
                this.рынСтВклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal БалСтИскл {
            get {
                return this.балСтИсклField;
            }
            set {
                this.балСтИсклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool БалСтИсклSpecified {
            get {
                return this.балСтИсклFieldSpecified;
            }
            set {
                this.балСтИсклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal РынСтИскл {
            get {
                return this.рынСтИсклField;
            }
            set {
                this.рынСтИсклField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool РынСтИсклSpecified {
            get {
                return this.рынСтИсклFieldSpecified;
            }
            set {
                this.рынСтИсклFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвОписИмущПрЗалог ПрЗалог {
            get {
                return this.прЗалогField;
            }
            set {
                this.прЗалогField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвРаботник {
        
        private ФайлДокументОтчетАУСвРаботникСвРабот[] свРаботField;
        
        private string колРабПродField;
        
        private string колРабУволField;
        
        [System.Xml.Serialization.XmlElementAttribute("СвРабот")]
        public ФайлДокументОтчетАУСвРаботникСвРабот[] СвРабот {
            get {
                return this.свРаботField;
            }
            set {
                this.свРаботField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string КолРабПрод {
            get {
                return this.колРабПродField;
            }
            set {
                this.колРабПродField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string КолРабУвол {
            get {
                return this.колРабУволField;
            }
            set {
                this.колРабУволField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвРаботникСвРабот {
        
        private ФИОТип фИОField;
        
        private string иННФЛField;
        
        private ФайлДокументОтчетАУСвРаботникСвРаботГруппа группаField;
        
        private string должнField;
        
        private string датаУведУвField;
        
        private string датаПрикУвField;
        
        public ФИОТип ФИО {
            get {
                return this.фИОField;
            }
            set {
                this.фИОField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ИННФЛ {
            get {
                return this.иННФЛField;
            }
            set {
                this.иННФЛField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвРаботникСвРаботГруппа Группа {
            get {
                return this.группаField;
            }
            set {
                this.группаField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Должн {
            get {
                return this.должнField;
            }
            set {
                this.должнField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаУведУв {
            get {
                return this.датаУведУвField;
            }
            set {
                this.датаУведУвField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПрикУв {
            get {
                return this.датаПрикУвField;
            }
            set {
                this.датаПрикУвField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвРазмТреб {
        
        private object itemField;
        
        private ФайлДокументОтчетАУСвРазмТребОчерУпл очерУплField;
        
        private ФайлДокументОтчетАУСвРазмТребПрЗалог прЗалогField;

        private bool прЗалогFieldSpecified;
        
        private ФайлДокументОтчетАУСвРазмТребТипПлат типПлатField;

        private bool типПлатFieldSpecified;
        
        private decimal суммТКField;
        
        private string датаПогашField;
        
        private decimal суммПогашField;

        private bool суммПогашFieldSpecified;
        
        private string процПогашField;
        
        [System.Xml.Serialization.XmlElementAttribute("СвКредФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвКредЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвРазмТребОчерУпл ОчерУпл {
            get {
                return this.очерУплField;
            }
            set {
                this.очерУплField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвРазмТребПрЗалог ПрЗалог {
            get {
                return this.прЗалогField;
            }
            set {
                this.прЗалогField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ПрЗалогSpecified {
            get {
                return this.прЗалогFieldSpecified;
            }
            set {
                this.прЗалогFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвРазмТребТипПлат ТипПлат {
            get {
                return this.типПлатField;
            }
            set {
                this.типПлатField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ТипПлатSpecified {
            get {
                return this.типПлатFieldSpecified;
            }
            set {
                this.типПлатFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммТК {
            get {
                return this.суммТКField;
            }
            set {
                this.суммТКField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПогаш {
            get {
                return this.датаПогашField;
            }
            set {
                this.датаПогашField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммПогаш {
            get {
                return this.суммПогашField;
            }
            set {
                this.суммПогашField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СуммПогашSpecified {
            get {
                return this.суммПогашFieldSpecified;
            }
            set {
                this.суммПогашFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string ПроцПогаш {
            get {
                return this.процПогашField;
            }
            set {
                this.процПогашField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвРасход {
        
        private string видРасходField;
        
        private decimal суммРасходField;
        
        private string номПротСКField;
        
        private string датаПротСКField;
        
        private string цельРасходField;
        
        private string источникField;
        
        private decimal суммПоступField;

        private bool суммПоступFieldSpecified;
        
        private string датаПоступField;
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ВидРасход {
            get {
                return this.видРасходField;
            }
            set {
                this.видРасходField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммРасход {
            get {
                return this.суммРасходField;
            }
            set {
                this.суммРасходField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НомПротСК {
            get {
                return this.номПротСКField;
            }
            set {
                this.номПротСКField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПротСК {
            get {
                return this.датаПротСКField;
            }
            set {
                this.датаПротСКField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ЦельРасход {
            get {
                return this.цельРасходField;
            }
            set {
                this.цельРасходField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Источник {
            get {
                return this.источникField;
            }
            set {
                this.источникField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммПоступ {
            get {
                return this.суммПоступField;
            }
            set {
                this.суммПоступField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool СуммПоступSpecified {
            get {
                return this.суммПоступFieldSpecified;
            }
            set {
                this.суммПоступFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПоступ {
            get {
                return this.датаПоступField;
            }
            set {
                this.датаПоступField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвСуммОбяз {
        
        private object itemField;
        
        private ФайлДокументОтчетАУСвСуммОбязОчерУпл очерУплField;

        private bool очерУплFieldSpecified;
        
        private decimal начисленоField;

        private bool начисленоFieldSpecified;
        
        private decimal погашеноField;

        private bool погашеноFieldSpecified;
        
        private decimal непогОстField;

        private bool непогОстFieldSpecified;
        
        private string назнПлатField;
        
        private string оснОбрЗадField;
        
        private string датаПогашField;
        
        private ФайлДокументОтчетАУСвСуммОбязПроцОбст процОбстField;

        private bool процОбстFieldSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute("СвКредФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвКредЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвСуммОбязОчерУпл ОчерУпл {
            get {
                return this.очерУплField;
            }
            set {
                this.очерУплField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ОчерУплSpecified {
            get {
                return this.очерУплFieldSpecified;
            }
            set {
                this.очерУплFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal Начислено {
            get {
                return this.начисленоField;
            }
            set {
                this.начисленоField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool НачисленоSpecified {
            get {
                return this.начисленоFieldSpecified;
            }
            set {
                this.начисленоFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal Погашено {
            get {
                return this.погашеноField;
            }
            set {
                this.погашеноField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ПогашеноSpecified {
            get {
                return this.погашеноFieldSpecified;
            }
            set {
                this.погашеноFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal НепогОст {
            get {
                return this.непогОстField;
            }
            set {
                this.непогОстField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool НепогОстSpecified {
            get {
                return this.непогОстFieldSpecified;
            }
            set {
                this.непогОстFieldSpecified = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string НазнПлат {
            get {
                return this.назнПлатField;
            }
            set {
                this.назнПлатField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ОснОбрЗад {
            get {
                return this.оснОбрЗадField;
            }
            set {
                this.оснОбрЗадField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаПогаш {
            get {
                return this.датаПогашField;
            }
            set {
                this.датаПогашField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ФайлДокументОтчетАУСвСуммОбязПроцОбст ПроцОбст {
            get {
                return this.процОбстField;
            }
            set {
                this.процОбстField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ПроцОбстSpecified {
            get {
                return this.процОбстFieldSpecified;
            }
            set {
                this.процОбстFieldSpecified = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public partial class ФайлДокументОтчетАУСвТретЛиц {
        
        private string резПрРабField;
        
        private object itemField;
        
        private decimal суммТребField;
        
        private string датаТребField;
        
        public string РезПрРаб {
            get {
                return this.резПрРабField;
            }
            set {
                this.резПрРабField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("СвПривФЛ", typeof(СвФЛНТип))]
        [System.Xml.Serialization.XmlElementAttribute("СвПривЮЛ", typeof(СвЮЛНТип))]
        public object Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public decimal СуммТреб {
            get {
                return this.суммТребField;
            }
            set {
                this.суммТребField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ДатаТреб {
            get {
                return this.датаТребField;
            }
            set {
                this.датаТребField = value;
            }
        }
    }
}
