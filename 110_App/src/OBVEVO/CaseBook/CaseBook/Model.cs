namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдресМЖРФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдресМЖРФ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГородТип1 ГородField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ДомField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИндексField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КвартField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодАдрКладрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодРегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КорпусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private НаселПунктТип1 НаселПунктField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РайонТип1 РайонField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РегионТип1 РегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УлицаТип1 УлицаField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГородТип1 Город
        {
            get
            {
                return this.ГородField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГородField, value) != true))
                {
                    this.ГородField = value;
                    this.RaisePropertyChanged("Город");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Дом
        {
            get
            {
                return this.ДомField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ДомField, value) != true))
                {
                    this.ДомField = value;
                    this.RaisePropertyChanged("Дом");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Индекс
        {
            get
            {
                return this.ИндексField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ИндексField, value) != true))
                {
                    this.ИндексField = value;
                    this.RaisePropertyChanged("Индекс");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Кварт
        {
            get
            {
                return this.КвартField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КвартField, value) != true))
                {
                    this.КвартField = value;
                    this.RaisePropertyChanged("Кварт");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодАдрКладр
        {
            get
            {
                return this.КодАдрКладрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодАдрКладрField, value) != true))
                {
                    this.КодАдрКладрField = value;
                    this.RaisePropertyChanged("КодАдрКладр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодРегион
        {
            get
            {
                return this.КодРегионField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодРегионField, value) != true))
                {
                    this.КодРегионField = value;
                    this.RaisePropertyChanged("КодРегион");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Корпус
        {
            get
            {
                return this.КорпусField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КорпусField, value) != true))
                {
                    this.КорпусField = value;
                    this.RaisePropertyChanged("Корпус");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public НаселПунктТип1 НаселПункт
        {
            get
            {
                return this.НаселПунктField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаселПунктField, value) != true))
                {
                    this.НаселПунктField = value;
                    this.RaisePropertyChanged("НаселПункт");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РайонТип1 Район
        {
            get
            {
                return this.РайонField;
            }
            set
            {
                if ((object.ReferenceEquals(this.РайонField, value) != true))
                {
                    this.РайонField = value;
                    this.RaisePropertyChanged("Район");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РегионТип1 Регион
        {
            get
            {
                return this.РегионField;
            }
            set
            {
                if ((object.ReferenceEquals(this.РегионField, value) != true))
                {
                    this.РегионField = value;
                    this.RaisePropertyChanged("Регион");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УлицаТип1 Улица
        {
            get
            {
                return this.УлицаField;
            }
            set
            {
                if ((object.ReferenceEquals(this.УлицаField, value) != true))
                {
                    this.УлицаField = value;
                    this.RaisePropertyChanged("Улица");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРожд", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРожд : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string МестоРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРождПрДатаРожд ПрДатаРождField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРожд
        {
            get
            {
                return this.ДатаРождField;
            }
            set
            {
                if ((this.ДатаРождField.Equals(value) != true))
                {
                    this.ДатаРождField = value;
                    this.RaisePropertyChanged("ДатаРожд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string МестоРожд
        {
            get
            {
                return this.МестоРождField;
            }
            set
            {
                if ((object.ReferenceEquals(this.МестоРождField, value) != true))
                {
                    this.МестоРождField = value;
                    this.RaisePropertyChanged("МестоРожд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРождПрДатаРожд ПрДатаРожд
        {
            get
            {
                return this.ПрДатаРождField;
            }
            set
            {
                if ((this.ПрДатаРождField.Equals(value) != true))
                {
                    this.ПрДатаРождField = value;
                    this.RaisePropertyChanged("ПрДатаРожд");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИмяField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОтчествоField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ФамилияField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИННФЛ
        {
            get
            {
                return this.ИННФЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ИННФЛField, value) != true))
                {
                    this.ИННФЛField = value;
                    this.RaisePropertyChanged("ИННФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Имя
        {
            get
            {
                return this.ИмяField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ИмяField, value) != true))
                {
                    this.ИмяField = value;
                    this.RaisePropertyChanged("Имя");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Отчество
        {
            get
            {
                return this.ОтчествоField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ОтчествоField, value) != true))
                {
                    this.ОтчествоField = value;
                    this.RaisePropertyChanged("Отчество");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Фамилия
        {
            get
            {
                return this.ФамилияField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ФамилияField, value) != true))
                {
                    this.ФамилияField = value;
                    this.RaisePropertyChanged("Фамилия");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛУдЛичнФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛУдЛичнФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ВыдДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодВидДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодВыдДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string СерНомДокField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ВыдДок
        {
            get
            {
                return this.ВыдДокField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ВыдДокField, value) != true))
                {
                    this.ВыдДокField = value;
                    this.RaisePropertyChanged("ВыдДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаДок
        {
            get
            {
                return this.ДатаДокField;
            }
            set
            {
                if ((this.ДатаДокField.Equals(value) != true))
                {
                    this.ДатаДокField = value;
                    this.RaisePropertyChanged("ДатаДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодВидДок
        {
            get
            {
                return this.КодВидДокField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодВидДокField, value) != true))
                {
                    this.КодВидДокField = value;
                    this.RaisePropertyChanged("КодВидДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодВыдДок
        {
            get
            {
                return this.КодВыдДокField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодВыдДокField, value) != true))
                {
                    this.КодВыдДокField = value;
                    this.RaisePropertyChanged("КодВыдДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимДок
        {
            get
            {
                return this.НаимДокField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимДокField, value) != true))
                {
                    this.НаимДокField = value;
                    this.RaisePropertyChanged("НаимДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СерНомДок
        {
            get
            {
                return this.СерНомДокField;
            }
            set
            {
                if ((object.ReferenceEquals(this.СерНомДокField, value) != true))
                {
                    this.СерНомДокField = value;
                    this.RaisePropertyChanged("СерНомДок");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвФЛЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class СвФЛЕГРЮЛТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИмяField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОтчествоField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ФамилияField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИННФЛ
        {
            get
            {
                return this.ИННФЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ИННФЛField, value) != true))
                {
                    this.ИННФЛField = value;
                    this.RaisePropertyChanged("ИННФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Имя
        {
            get
            {
                return this.ИмяField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ИмяField, value) != true))
                {
                    this.ИмяField = value;
                    this.RaisePropertyChanged("Имя");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Отчество
        {
            get
            {
                return this.ОтчествоField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ОтчествоField, value) != true))
                {
                    this.ОтчествоField = value;
                    this.RaisePropertyChanged("Отчество");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Фамилия
        {
            get
            {
                return this.ФамилияField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ФамилияField, value) != true))
                {
                    this.ФамилияField = value;
                    this.RaisePropertyChanged("Фамилия");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЛицензияСвПриостЛиц", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЛицензияСвПриостЛиц1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаПриостЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ЛицОргПриостЛицField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаПриостЛиц
        {
            get
            {
                return this.ДатаПриостЛицField;
            }
            set
            {
                if ((this.ДатаПриостЛицField.Equals(value) != true))
                {
                    this.ДатаПриостЛицField = value;
                    this.RaisePropertyChanged("ДатаПриостЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ЛицОргПриостЛиц
        {
            get
            {
                return this.ЛицОргПриостЛицField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ЛицОргПриостЛицField, value) != true))
                {
                    this.ЛицОргПриостЛицField = value;
                    this.RaisePropertyChanged("ЛицОргПриостЛиц");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОКВЭДТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class СвОКВЭДТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодОКВЭДField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимОКВЭДField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОКВЭДТипПрВерсОКВЭД1 ПрВерсОКВЭДField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр
        {
            get
            {
                return this.ГРНДатаИспрField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true))
                {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодОКВЭД
        {
            get
            {
                return this.КодОКВЭДField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодОКВЭДField, value) != true))
                {
                    this.КодОКВЭДField = value;
                    this.RaisePropertyChanged("КодОКВЭД");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимОКВЭД
        {
            get
            {
                return this.НаимОКВЭДField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимОКВЭДField, value) != true))
                {
                    this.НаимОКВЭДField = value;
                    this.RaisePropertyChanged("НаимОКВЭД");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОКВЭДТипПрВерсОКВЭД1 ПрВерсОКВЭД
        {
            get
            {
                return this.ПрВерсОКВЭДField;
            }
            set
            {
                if ((this.ПрВерсОКВЭДField.Equals(value) != true))
                {
                    this.ПрВерсОКВЭДField = value;
                    this.RaisePropertyChanged("ПрВерсОКВЭД");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодСпОбрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимСпОбрЮЛField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодСпОбрЮЛ
        {
            get
            {
                return this.КодСпОбрЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.КодСпОбрЮЛField, value) != true))
                {
                    this.КодСпОбрЮЛField = value;
                    this.RaisePropertyChanged("КодСпОбрЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСпОбрЮЛ
        {
            get
            {
                return this.НаимСпОбрЮЛField;
            }
            set
            {
                if ((object.ReferenceEquals(this.НаимСпОбрЮЛField, value) != true))
                {
                    this.НаимСпОбрЮЛField = value;
                    this.RaisePropertyChanged("НаимСпОбрЮЛ");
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
