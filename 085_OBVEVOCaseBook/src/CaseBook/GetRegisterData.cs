using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace OBVEVO.CaseBook.CaseBook
{
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name = "ФайлДокументСвЮЛСвТипУставСвНПАУтвТУ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвТипУставСвНПАУтвТУ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private string ВидНПАField;

        [OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаНПАField;

        [OptionalFieldAttribute()]
        private string НаимГОУтвТУField;

        [OptionalFieldAttribute()]
        private string НаимНПАField;

        [OptionalFieldAttribute()]
        private string НомерНПАField;

        [OptionalFieldAttribute()]
        private string НомерПрилField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public string ВидНПА
        {
            get
            {
                return this.ВидНПАField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ВидНПАField, value) != true))
                {
                    this.ВидНПАField = value;
                    this.RaisePropertyChanged("ВидНПА");
                }
            }
        }

        [DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаНПА
        {
            get
            {
                return this.ДатаНПАField;
            }
            set
            {
                if ((this.ДатаНПАField.Equals(value) != true))
                {
                    this.ДатаНПАField = value;
                    this.RaisePropertyChanged("ДатаНПА");
                }
            }
        }

        [DataMemberAttribute()]
        public string НаимГОУтвТУ
        {
            get
            {
                return this.НаимГОУтвТУField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимГОУтвТУField, value) != true))
                {
                    this.НаимГОУтвТУField = value;
                    this.RaisePropertyChanged("НаимГОУтвТУ");
                }
            }
        }

        [DataMemberAttribute()]
        public string НаимНПА
        {
            get
            {
                return this.НаимНПАField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимНПАField, value) != true))
                {
                    this.НаимНПАField = value;
                    this.RaisePropertyChanged("НаимНПА");
                }
            }
        }

        [DataMemberAttribute()]
        public string НомерНПА
        {
            get
            {
                return this.НомерНПАField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НомерНПАField, value) != true))
                {
                    this.НомерНПАField = value;
                    this.RaisePropertyChanged("НомерНПА");
                }
            }
        }

        [DataMemberAttribute()]
        public string НомерПрил
        {
            get
            {
                return this.НомерПрилField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НомерПрилField, value) != true))
                {
                    this.НомерПрилField = value;
                    this.RaisePropertyChanged("НомерПрил");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name = "ФайлДокументСвЮЛСвРеоргСвСтатус", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРеоргСвСтатус1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private string КодСтатусЮЛField;

        [OptionalFieldAttribute()]
        private string НаимСтатусЮЛField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public string КодСтатусЮЛ
        {
            get
            {
                return this.КодСтатусЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодСтатусЮЛField, value) != true))
                {
                    this.КодСтатусЮЛField = value;
                    this.RaisePropertyChanged("КодСтатусЮЛ");
                }
            }
        }

        [DataMemberAttribute()]
        public string НаимСтатусЮЛ
        {
            get
            {
                return this.НаимСтатусЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимСтатусЮЛField, value) != true))
                {
                    this.НаимСтатусЮЛField = value;
                    this.RaisePropertyChanged("НаимСтатусЮЛ");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name = "ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;

        [OptionalFieldAttribute()]
        private string ИННField;

        [OptionalFieldAttribute()]
        private string НаимЮЛПолнField;

        [OptionalFieldAttribute()]
        private string ОГРНField;

        [OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвРеоргЮЛСостЮЛпосле1 СостЮЛпослеField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИсправField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true))
                {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        [DataMemberAttribute()]
        public string ИНН
        {
            get
            {
                return this.ИННField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ИННField, value) != true))
                {
                    this.ИННField = value;
                    this.RaisePropertyChanged("ИНН");
                }
            }
        }

        [DataMemberAttribute()]
        public string НаимЮЛПолн
        {
            get
            {
                return this.НаимЮЛПолнField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимЮЛПолнField, value) != true))
                {
                    this.НаимЮЛПолнField = value;
                    this.RaisePropertyChanged("НаимЮЛПолн");
                }
            }
        }

        [DataMemberAttribute()]
        public string ОГРН
        {
            get
            {
                return this.ОГРНField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ОГРНField, value) != true))
                {
                    this.ОГРНField = value;
                    this.RaisePropertyChanged("ОГРН");
                }
            }
        }

        [DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРеоргСвРеоргЮЛСостЮЛпосле1 СостЮЛпосле
        {
            get
            {
                return this.СостЮЛпослеField;
            }
            set
            {
                if ((this.СостЮЛпослеField.Equals(value) != true))
                {
                    this.СостЮЛпослеField = value;
                    this.RaisePropertyChanged("СостЮЛпосле");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name = "ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаПубликацииField;

        [OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРешField;

        [OptionalFieldAttribute()]
        private string НомерЖурналаField;

        [OptionalFieldAttribute()]
        private string НомерРешField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаПубликации
        {
            get
            {
                return this.ДатаПубликацииField;
            }
            set
            {
                if ((this.ДатаПубликацииField.Equals(value) != true))
                {
                    this.ДатаПубликацииField = value;
                    this.RaisePropertyChanged("ДатаПубликации");
                }
            }
        }

        [DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРеш
        {
            get
            {
                return this.ДатаРешField;
            }
            set
            {
                if ((this.ДатаРешField.Equals(value) != true))
                {
                    this.ДатаРешField = value;
                    this.RaisePropertyChanged("ДатаРеш");
                }
            }
        }

        [DataMemberAttribute()]
        public string НомерЖурнала
        {
            get
            {
                return this.НомерЖурналаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НомерЖурналаField, value) != true))
                {
                    this.НомерЖурналаField = value;
                    this.RaisePropertyChanged("НомерЖурнала");
                }
            }
        }

        [DataMemberAttribute()]
        public string НомерРеш
        {
            get
            {
                return this.НомерРешField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НомерРешField, value) != true))
                {
                    this.НомерРешField = value;
                    this.RaisePropertyChanged("НомерРеш");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name = "ФайлДокументСвЮЛСвСтатусСвСтатус", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвСтатусСвСтатус1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private string КодСтатусЮЛField;

        [OptionalFieldAttribute()]
        private string НаимСтатусЮЛField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public string КодСтатусЮЛ
        {
            get
            {
                return this.КодСтатусЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодСтатусЮЛField, value) != true))
                {
                    this.КодСтатусЮЛField = value;
                    this.RaisePropertyChanged("КодСтатусЮЛ");
                }
            }
        }

        [DataMemberAttribute()]
        public string НаимСтатусЮЛ
        {
            get
            {
                return this.НаимСтатусЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимСтатусЮЛField, value) != true))
                {
                    this.НаимСтатусЮЛField = value;
                    this.RaisePropertyChanged("НаимСтатусЮЛ");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргПредИнЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУпрОргПредИнЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private АдрИнЕГРЮЛТип1 АдрМЖИнField;

        [OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 АдресМЖРФField;

        [OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [OptionalFieldAttribute()]
        private СвНомТелТип1 СвНомТелField;

        [OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;

        [OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 СвФЛField;

        [OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public АдрИнЕГРЮЛТип1 АдрМЖИн
        {
            get
            {
                return this.АдрМЖИнField;
            }
            set
            {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true))
                {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }

        [DataMemberAttribute()]
        public АдрРФЕГРЮЛТип1 АдресМЖРФ
        {
            get
            {
                return this.АдресМЖРФField;
            }
            set
            {
                if ((object.ReferenceEquals(this.АдресМЖРФField, value) != true))
                {
                    this.АдресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }

        [DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаПерв
        {
            get
            {
                return this.ГРНДатаПервField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаПервField, value) != true))
                {
                    this.ГРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }

        [DataMemberAttribute()]
        public СвНомТелТип1 СвНомТел
        {
            get
            {
                return this.СвНомТелField;
            }
            set
            {
                if ((object.ReferenceEquals(this.СвНомТелField, value) != true))
                {
                    this.СвНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
                }
            }
        }

        [DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ
        {
            get
            {
                return this.СвРождФЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.СвРождФЛField, value) != true))
                {
                    this.СвРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }

        [DataMemberAttribute()]
        public СвФЛЕГРЮЛТип1 СвФЛ
        {
            get
            {
                return this.СвФЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.СвФЛField, value) != true))
                {
                    this.СвФЛField = value;
                    this.RaisePropertyChanged("СвФЛ");
                }
            }
        }

        [DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ
        {
            get
            {
                return this.УдЛичнФЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.УдЛичнФЛField, value) != true))
                {
                    this.УдЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name = "СвНомТелТип", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвНомТелТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;

        [OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;

        [OptionalFieldAttribute()]
        private string НомТелField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата
        {
            get
            {
                return this.ГРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаField, value) != true))
                {
                    this.ГРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИсправField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true))
                {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        [DataMemberAttribute()]
        public string НомТел
        {
            get
            {
                return this.НомТелField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НомТелField, value) != true))
                {
                    this.НомТелField = value;
                    this.RaisePropertyChanged("НомТел");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
