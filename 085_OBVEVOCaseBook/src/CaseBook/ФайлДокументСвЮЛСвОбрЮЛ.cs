using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ФайлДокументСвЮЛСвОбрЮЛ", Namespace = "")]
    public class ФайлДокументСвЮЛСвОбрЮЛ : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private DateTime? датаОГРНField;

        [OptionalField]
        private DateTime? датаРегField;

        [OptionalField]
        private string наимРОField;

        [OptionalField]
        private string оГРНField;

        [OptionalField]
        private string регНомField;

        [OptionalField]
        private ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ спОбрЮЛField;

        [OptionalField]
        private ГРНДатаТип гРНДатаField;

        [OptionalField]
        private ГРНДатаТип гРНДатаИсprField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PropertyChangedEventHandler PropertyChangedField;

        [Browsable(false)]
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

        [DataMember]
        public DateTime? ДатаОГРН
        {
            get
            {
                return this.датаОГРНField;
            }
            set
            {
                if ((this.датаОГРНField.Equals(value) != true))
                {
                    this.датаОГРНField = value;
                    this.RaisePropertyChanged("ДатаОГРН");
                }
            }
        }

        [DataMember]
        public DateTime? ДатаРег
        {
            get
            {
                return this.датаРегField;
            }
            set
            {
                if ((this.датаРегField.Equals(value) != true))
                {
                    this.датаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }

        [DataMember]
        public string НаимРО
        {
            get
            {
                return this.наимРОField;
            }
            set
            {
                if ((object.ReferenceEquals(this.наимРОField, value) != true))
                {
                    this.наимРОField = value;
                    this.RaisePropertyChanged("НаимРО");
                }
            }
        }

        [DataMember]
        public string ОГРН
        {
            get
            {
                return this.оГРНField;
            }
            set
            {
                if ((object.ReferenceEquals(this.оГРНField, value) != true))
                {
                    this.оГРНField = value;
                    this.RaisePropertyChanged("ОГРН");
                }
            }
        }

        [DataMember]
        public string РегНом
        {
            get
            {
                return this.регНомField;
            }
            set
            {
                if ((object.ReferenceEquals(this.регНомField, value) != true))
                {
                    this.регНомField = value;
                    this.RaisePropertyChanged("РегНом");
                }
            }
        }

        [DataMember]
        public ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ СпОбрЮЛ
        {
            get
            {
                return this.спОбрЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.спОбрЮЛField, value) != true))
                {
                    this.спОбрЮЛField = value;
                    this.RaisePropertyChanged("СпОбрЮЛ");
                }
            }
        }

        [DataMember(Order = 6)]
        public ГРНДатаТип ГРНДата
        {
            get
            {
                return this.гРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true))
                {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [DataMember(Order = 7)]
        public ГРНДатаТип ГРНДатаИспр
        {
            get
            {
                return this.гРНДатаИсprField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаИсprField, value) != true))
                {
                    this.гРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
            remove
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ФайлДокументСвЮЛСвРегОрг", Namespace = "")]
    public class ФайлДокументСвЮЛСвРегОрг : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string аддрРОField;

        [OptionalField]
        private string кодНОField;

        [OptionalField]
        private string наимНОField;

        [OptionalField]
        private ГРНДатаТип гРНДатаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PropertyChangedEventHandler PropertyChangedField;

        [Browsable(false)]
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

        [DataMember]
        public string АдрРО
        {
            get
            {
                return this.аддрРОField;
            }
            set
            {
                if ((object.ReferenceEquals(this.аддрРОField, value) != true))
                {
                    this.аддрРОField = value;
                    this.RaisePropertyChanged("АдрРО");
                }
            }
        }

        [DataMember]
        public string КодНО
        {
            get
            {
                return this.кодНОField;
            }
            set
            {
                if ((object.ReferenceEquals(this.кодНОField, value) != true))
                {
                    this.кодНОField = value;
                    this.RaisePropertyChanged("КодНО");
                }
            }
        }

        [DataMember]
        public string НаимНО
        {
            get
            {
                return this.наимНОField;
            }
            set
            {
                if ((object.ReferenceEquals(this.наимНОField, value) != true))
                {
                    this.наимНОField = value;
                    this.RaisePropertyChanged("НаимНО");
                }
            }
        }

        [DataMember(Order = 3)]
        public ГРНДатаТип ГРНДата
        {
            get
            {
                return this.гРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true))
                {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
            remove
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ФайлДокументСвЮЛСвПрекрЮЛ", Namespace = "")]
    public class ФайлДокументСвЮЛСвПрекрЮЛ : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private System.DateTime датаПрекрЮЛField;

        [OptionalField]
        private ФайлДокументСвЮЛСвПрекрЮЛСпПрекрЮЛ спПрекрЮЛField;

        [OptionalField]
        private СвРегОргТип свРегОргField;

        [OptionalField]
        private ГРНДатаТип гРНДатаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PropertyChangedEventHandler PropertyChangedField;

        [Browsable(false)]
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

        [DataMember]
        public System.DateTime ДатаПрекрЮЛ
        {
            get
            {
                return this.датаПрекрЮЛField;
            }
            set
            {
                if ((this.датаПрекрЮЛField.Equals(value) != true))
                {
                    this.датаПрекрЮЛField = value;
                    this.RaisePropertyChanged("ДатаПрекрЮЛ");
                }
            }
        }

        [DataMember]
        public ФайлДокументСвЮЛСвПрекрЮЛСпПрекрЮЛ СпПрекрЮЛ
        {
            get
            {
                return this.спПрекрЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.спПрекрЮЛField, value) != true))
                {
                    this.спПрекрЮЛField = value;
                    this.RaisePropertyChanged("СпПрекрЮЛ");
                }
            }
        }

        [DataMember(Order = 2)]
        public СвРегОргТип СвРегОрг
        {
            get
            {
                return this.свРегОргField;
            }
            set
            {
                if ((object.ReferenceEquals(this.свРегОргField, value) != true))
                {
                    this.свРегОргField = value;
                    this.RaisePropertyChanged("СвРегОрг");
                }
            }
        }

        [DataMember(Order = 3)]
        public ГРНДатаТип ГРНДата
        {
            get
            {
                return this.гРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true))
                {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
            remove
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ФайлДокументСвЮЛСвУчетНО", Namespace = "")]
    public class ФайлДокументСвЮЛСвУчетНО : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private System.DateTime датаПостУчField;

        [OptionalField]
        private string иННField;

        [OptionalField]
        private string кППField;

        [OptionalField]
        private СвНОТип свНОField;

        [OptionalField]
        private ГРНДатаТип гРНДатаField;

        [OptionalField]
        private ГРНДатаТип гРНДатаИсprField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PropertyChangedEventHandler PropertyChangedField;

        [Browsable(false)]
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

        [DataMember]
        public System.DateTime ДатаПостУч
        {
            get
            {
                return this.датаПостУчField;
            }
            set
            {
                if ((this.датаПостУчField.Equals(value) != true))
                {
                    this.датаПостУчField = value;
                    this.RaisePropertyChanged("ДатаПостУч");
                }
            }
        }

        [DataMember]
        public string ИНН
        {
            get
            {
                return this.иННField;
            }
            set
            {
                if ((object.ReferenceEquals(this.иННField, value) != true))
                {
                    this.иННField = value;
                    this.RaisePropertyChanged("ИНН");
                }
            }
        }

        [DataMember]
        public string КПП
        {
            get
            {
                return this.кППField;
            }
            set
            {
                if ((object.ReferenceEquals(this.кППField, value) != true))
                {
                    this.кППField = value;
                    this.RaisePropertyChanged("КПП");
                }
            }
        }

        [DataMember]
        public СвНОТип СвНО
        {
            get
            {
                return this.свНОField;
            }
            set
            {
                if ((object.ReferenceEquals(this.свНОField, value) != true))
                {
                    this.свНОField = value;
                    this.RaisePropertyChanged("СвНО");
                }
            }
        }

        [DataMember(Order = 4)]
        public ГРНДатаТип ГРНДата
        {
            get
            {
                return this.гРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true))
                {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [DataMember(Order = 5)]
        public ГРНДатаТип ГРНДатаИспр
        {
            get
            {
                return this.гРНДатаИсprField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаИсprField, value) != true))
                {
                    this.гРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
            remove
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ФайлДокументСвЮЛСвРегПФ", Namespace = "")]
    public class ФайлДокументСвЮЛСвРегПФ : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private System.DateTime датаРегField;

        [OptionalField]
        private string регНомПФField;

        [OptionalField]
        private ФайлДокументСвЮЛСвРегПФСвОргПФ свОргПФField;

        [OptionalField]
        private ГРНДатаТип гРНДатаField;

        [OptionalField]
        private ГРНДатаТип гРНДатаИсprField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PropertyChangedEventHandler PropertyChangedField;

        [Browsable(false)]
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

        [DataMember]
        public System.DateTime ДатаРег
        {
            get
            {
                return this.датаРегField;
            }
            set
            {
                if ((this.датаРегField.Equals(value) != true))
                {
                    this.датаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }

        [DataMember]
        public string РегНомПФ
        {
            get
            {
                return this.регНомПФField;
            }
            set
            {
                if ((object.ReferenceEquals(this.регНомПФField, value) != true))
                {
                    this.регНомПФField = value;
                    this.RaisePropertyChanged("РегНомПФ");
                }
            }
        }

        [DataMember]
        public ФайлДокументСвЮЛСвРегПФСвОргПФ СвОргПФ
        {
            get
            {
                return this.свОргПФField;
            }
            set
            {
                if ((object.ReferenceEquals(this.свОргПФField, value) != true))
                {
                    this.свОргПФField = value;
                    this.RaisePropertyChanged("СвОргПФ");
                }
            }
        }

        [DataMember(Order = 3)]
        public ГРНДатаТип ГРНДата
        {
            get
            {
                return this.гРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true))
                {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [DataMember(Order = 4)]
        public ГРНДатаТип ГРНДатаИспр
        {
            get
            {
                return this.гРНДатаИсprField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаИсprField, value) != true))
                {
                    this.гРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
            remove
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ФайлДокументСвЮЛСвРегФСС", Namespace = "")]
    public class ФайлДокументСвЮЛСвРегФСС : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private System.DateTime датаРегField;

        [OptionalField]
        private string регНомФССField;

        [OptionalField]
        private ФайлДокументСвЮЛСвРегФСССвОргФСС свОргФССField;

        [OptionalField]
        private ГРНДатаТип гРНДатаField;

        [OptionalField]
        private ГРНДатаТип гРНДатаИсprField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PropertyChangedEventHandler PropertyChangedField;

        [Browsable(false)]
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

        [DataMember]
        public System.DateTime ДатаРег
        {
            get
            {
                return this.датаРегField;
            }
            set
            {
                if ((this.датаРегField.Equals(value) != true))
                {
                    this.датаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }

        [DataMember]
        public string РегНомФСС
        {
            get
            {
                return this.регНомФССField;
            }
            set
            {
                if ((object.ReferenceEquals(this.регНомФССField, value) != true))
                {
                    this.регНомФССField = value;
                    this.RaisePropertyChanged("РегНомФСС");
                }
            }
        }

        [DataMember]
        public ФайлДокументСвЮЛСвРегФСССвОргФСС СвОргФСС
        {
            get
            {
                return this.свОргФССField;
            }
            set
            {
                if ((object.ReferenceEquals(this.свОргФССField, value) != true))
                {
                    this.свОргФССField = value;
                    this.RaisePropertyChanged("СвОргФСС");
                }
            }
        }

        [DataMember(Order = 3)]
        public ГРНДатаТип ГРНДата
        {
            get
            {
                return this.гРНДатаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true))
                {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [DataMember(Order = 4)]
        public ГРНДатаТип ГРНДатаИспр
        {
            get
            {
                return this.гРНДатаИсprField;
            }
            set
            {
                if ((object.ReferenceEquals(this.гРНДатаИсprField, value) != true))
                {
                    this.гРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
            remove
            {
                PropertyChangedEventHandler handler = this.PropertyChangedField;
                PropertyChangedEventHandler propertyChanged;
                do
                {
                    propertyChanged = handler;
                    PropertyChangedEventHandler handler2 =
                        (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField,
                        handler2, propertyChanged);
                } while (handler != propertyChanged);
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
