using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.Threading;

namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Информация о рисках контрагента
    /// </summary>
    public partial class RiskFactorsInfo
        : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        /// <summary>
        /// Способности выступать учредителем банкротов - ЮЛ
        /// </summary>
        public partial class CbBankruptFounderOrganizationsFactor
            : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        {

            /// <summary>
            /// Событие, возникающее при изменении свойства
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
            {
                add
                {
                    PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.propertyChangedHandler, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }

                remove
                {
                    PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.propertyChangedHandler, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }
            }

            protected void RaisePropertyChanged(String propertyName)
            {
                PropertyChangedEventHandler propertyChangedEvent = this.propertyChangedHandler;
                if ((propertyChangedEvent != null))
                {
                    propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                }
            }

            /// <summary>
            /// ЮЛ, выступающие учредителями банкротов
            /// </summary>
            [DataContract(Name = "RiskFactorsInfo.CbBankruptFounderOrganizationsFactor.CbBankruptFounderOrganizationInfo", Namespace = "")]
            [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
            [Serializable()]
            [DebuggerStepThrough()]
            public class CbBankruptFounderOrganizationInfo
                : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
            {

                [NonSerialized()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

                [OptionalField()]
                private int BankruptStateIdField;

                [OptionalField()]
                private string BankruptStateNameField;

                [OptionalField()]
                private System.Guid CaseIdField;

                [OptionalField()]
                private string CaseNumberField;

                [OptionalField()]
                private string InnField;

                [OptionalField()]
                private string NameField;

                [OptionalField()]
                private string OgrnField;

                [DebuggerBrowsable(DebuggerBrowsableState.Never)]
                private PropertyChangedEventHandler PropertyChangedEvent;

                /// <summary>
                /// ExtensionData
                /// </summary>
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

                /// <summary>
                /// Код статуса рассмотрения дела
                /// </summary>
                [DataMember()]
                public int BankruptStateId
                {
                    get
                    {
                        return this.BankruptStateIdField;
                    }
                    set
                    {
                        if ((this.BankruptStateIdField.Equals(value) != true))
                        {
                            this.BankruptStateIdField = value;
                            this.RaisePropertyChanged("BankruptStateId");
                        }
                    }
                }

                /// <summary>
                /// Статус рассмотрения дела
                /// </summary>
                [DataMember()]
                public string BankruptStateName
                {
                    get
                    {
                        return this.BankruptStateNameField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.BankruptStateNameField, value) != true))
                        {
                            this.BankruptStateNameField = value;
                            this.RaisePropertyChanged("BankruptStateName");
                        }
                    }
                }

                /// <summary>
                /// Идентификатор дела о банкротстве в CaseBook
                /// </summary>
                [DataMember()]
                public System.Guid CaseId
                {
                    get
                    {
                        return this.CaseIdField;
                    }
                    set
                    {
                        if ((this.CaseIdField.Equals(value) != true))
                        {
                            this.CaseIdField = value;
                            this.RaisePropertyChanged("CaseId");
                        }
                    }
                }

                /// <summary>
                /// Номер дела о банкротстве
                /// </summary>
                [DataMember()]
                public string CaseNumber
                {
                    get
                    {
                        return this.CaseNumberField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.CaseNumberField, value) != true))
                        {
                            this.CaseNumberField = value;
                            this.RaisePropertyChanged("CaseNumber");
                        }
                    }
                }

                /// <summary>
                /// ИНН организации, ИП или ФЛ
                /// </summary>
                [DataMember()]
                public string Inn
                {
                    get
                    {
                        return this.InnField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.InnField, value) != true))
                        {
                            this.InnField = value;
                            this.RaisePropertyChanged("Inn");
                        }
                    }
                }

                /// <summary>
                /// Наименование организации
                /// </summary>
                [DataMember()]
                public string Name
                {
                    get
                    {
                        return this.NameField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.NameField, value) != true))
                        {
                            this.NameField = value;
                            this.RaisePropertyChanged("Name");
                        }
                    }
                }

                /// <summary>
                /// ОГРН организации
                /// </summary>
                [DataMember()]
                public string Ogrn
                {
                    get
                    {
                        return this.OgrnField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.OgrnField, value) != true))
                        {
                            this.OgrnField = value;
                            this.RaisePropertyChanged("Ogrn");
                        }
                    }
                }

                /// <summary>
                /// Событие, возникающее при изменении свойства
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
                {
                    add
                    {
                        PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                        PropertyChangedEventHandler propertyChanged2;
                        do
                        {
                            propertyChanged2 = propertyChanged;
                            PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                            propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                        }
                        while (propertyChanged != propertyChanged2);
                    }

                    remove
                    {
                        PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                        PropertyChangedEventHandler propertyChanged2;
                        do
                        {
                            propertyChanged2 = propertyChanged;
                            PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                            propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                        }
                        while (propertyChanged != propertyChanged2);
                    }
                }

                protected void RaisePropertyChanged(String propertyName)
                {
                    PropertyChangedEventHandler propertyChangedEvent = this.PropertyChangedEvent;
                    if ((propertyChangedEvent != null))
                    {
                        propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }

        /// <summary>
        /// Способности выступать учредителем банкротов - ЮЛ - ФНС
        /// </summary>
        [DataContract(Name = "RiskFactorsInfo.FnsBankruptFounderOrganizationsFactor", Namespace = "")]
        [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
        [Serializable()]
        [DebuggerStepThrough()]
        public class FnsBankruptFounderOrganizationsFactor
            : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        {

            [NonSerialized()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

            [OptionalField()]
            private int CountField;

            [OptionalField()]
            private FnsBankruptFounderOrganizationsFactor.FnsBankruptFounderOrganizationInfo[] FnsBankruptFounderOrganizationsField;

            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private PropertyChangedEventHandler PropertyChangedEvent;

            /// <summary>
            /// ExtensionData
            /// </summary>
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

            /// <summary>
            /// Количество найденных ЮЛ
            /// </summary>
            [DataMember()]
            public int Count
            {
                get
                {
                    return this.CountField;
                }
                set
                {
                    if ((this.CountField.Equals(value) != true))
                    {
                        this.CountField = value;
                        this.RaisePropertyChanged("Count");
                    }
                }
            }

            /// <summary>
            /// ЮЛ из ФНС, выступающие учредителями банкротов
            /// </summary>
            [DataMember()]
            public FnsBankruptFounderOrganizationsFactor.FnsBankruptFounderOrganizationInfo[] FnsBankruptFounderOrganizations
            {
                get
                {
                    return this.FnsBankruptFounderOrganizationsField;
                }
                set
                {
                    if ((object.ReferenceEquals(this.FnsBankruptFounderOrganizationsField, value) != true))
                    {
                        this.FnsBankruptFounderOrganizationsField = value;
                        this.RaisePropertyChanged("FnsBankruptFounderOrganizations");
                    }
                }
            }

            /// <summary>
            /// Событие, возникающее при изменении свойства
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
            {
                add
                {
                    PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }

                remove
                {
                    PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }
            }

            protected void RaisePropertyChanged(String propertyName)
            {
                PropertyChangedEventHandler propertyChangedEvent = this.PropertyChangedEvent;
                if ((propertyChangedEvent != null))
                {
                    propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                }
            }

            /// <summary>
            /// ЮЛ, выступающие учредителями банкротов
            /// </summary>
            [DataContract(Name = "RiskFactorsInfo.FnsBankruptFounderOrganizationsFactor.FnsBankruptFounderOrganizationInfo", Namespace = "")]
            [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
            [Serializable()]
            [DebuggerStepThrough()]
            public class FnsBankruptFounderOrganizationInfo
                : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
            {

                [NonSerialized()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

                [OptionalField()]
                private int BankruptStateIdField;

                [OptionalField()]
                private string BankruptStateNameField;

                [OptionalField()]
                private System.Guid CaseIdField;

                [OptionalField()]
                private string CaseNumberField;

                [OptionalField()]
                private string InnField;

                [OptionalField()]
                private string NameField;

                [OptionalField()]
                private string OgrnField;

                [DebuggerBrowsable(DebuggerBrowsableState.Never)]
                private PropertyChangedEventHandler PropertyChangedEvent;

                /// <summary>
                /// ExtensionData
                /// </summary>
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

                /// <summary>
                /// Код статуса рассмотрения дела
                /// </summary>
                [DataMember()]
                public int BankruptStateId
                {
                    get
                    {
                        return this.BankruptStateIdField;
                    }
                    set
                    {
                        if ((this.BankruptStateIdField.Equals(value) != true))
                        {
                            this.BankruptStateIdField = value;
                            this.RaisePropertyChanged("BankruptStateId");
                        }
                    }
                }

                /// <summary>
                /// Статус рассмотрения дела
                /// </summary>
                [DataMember()]
                public string BankruptStateName
                {
                    get
                    {
                        return this.BankruptStateNameField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.BankruptStateNameField, value) != true))
                        {
                            this.BankruptStateNameField = value;
                            this.RaisePropertyChanged("BankruptStateName");
                        }
                    }
                }

                /// <summary>
                /// Идентификатор дела о банкротстве в CaseBook
                /// </summary>
                [DataMember()]
                public System.Guid CaseId
                {
                    get
                    {
                        return this.CaseIdField;
                    }
                    set
                    {
                        if ((this.CaseIdField.Equals(value) != true))
                        {
                            this.CaseIdField = value;
                            this.RaisePropertyChanged("CaseId");
                        }
                    }
                }

                /// <summary>
                /// Номер дела о банкротстве
                /// </summary>
                [DataMember()]
                public string CaseNumber
                {
                    get
                    {
                        return this.CaseNumberField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.CaseNumberField, value) != true))
                        {
                            this.CaseNumberField = value;
                            this.RaisePropertyChanged("CaseNumber");
                        }
                    }
                }

                /// <summary>
                /// ИНН организации, ИП или ФЛ
                /// </summary>
                [DataMember()]
                public string Inn
                {
                    get
                    {
                        return this.InnField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.InnField, value) != true))
                        {
                            this.InnField = value;
                            this.RaisePropertyChanged("Inn");
                        }
                    }
                }

                /// <summary>
                /// Наименование организации
                /// </summary>
                [DataMember()]
                public string Name
                {
                    get
                    {
                        return this.NameField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.NameField, value) != true))
                        {
                            this.NameField = value;
                            this.RaisePropertyChanged("Name");
                        }
                    }
                }

                /// <summary>
                /// ОГРН организации
                /// </summary>
                [DataMember()]
                public string Ogrn
                {
                    get
                    {
                        return this.OgrnField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.OgrnField, value) != true))
                        {
                            this.OgrnField = value;
                            this.RaisePropertyChanged("Ogrn");
                        }
                    }
                }

                /// <summary>
                /// Событие, возникающее при изменении свойства
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
                {
                    add
                    {
                        PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                        PropertyChangedEventHandler propertyChanged2;
                        do
                        {
                            propertyChanged2 = propertyChanged;
                            PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                            propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                        }
                        while (propertyChanged != propertyChanged2);
                    }

                    remove
                    {
                        PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                        PropertyChangedEventHandler propertyChanged2;
                        do
                        {
                            propertyChanged2 = propertyChanged;
                            PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                            propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                        }
                        while (propertyChanged != propertyChanged2);
                    }
                }

                protected void RaisePropertyChanged(String propertyName)
                {
                    PropertyChangedEventHandler propertyChangedEvent = this.PropertyChangedEvent;
                    if ((propertyChangedEvent != null))
                    {
                        propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }

        /// <summary>
        /// Наличие у организации существенных долгов по исполнительным производствам
        /// </summary>
        [DataContract(Name = "RiskFactorsInfo.SignificantDebtByExecutoryProcessFactor", Namespace = "")]
        [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
        [Serializable()]
        [DebuggerStepThrough()]
        public class SignificantDebtByExecutoryProcessFactor
            : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        {

            [NonSerialized()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

            [OptionalField()]
            private bool IsOrganizationHaveSignificantDebtByExecutoryProcessField;

            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private PropertyChangedEventHandler PropertyChangedEvent;

            /// <summary>
            /// ExtensionData
            /// </summary>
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

            [DataMember()]
            public bool IsOrganizationHaveSignificantDebtByExecutoryProcess
            {
                get
                {
                    return this.IsOrganizationHaveSignificantDebtByExecutoryProcessField;
                }
                set
                {
                    if ((this.IsOrganizationHaveSignificantDebtByExecutoryProcessField.Equals(value) != true))
                    {
                        this.IsOrganizationHaveSignificantDebtByExecutoryProcessField = value;
                        this.RaisePropertyChanged("IsOrganizationHaveSignificantDebtByExecutoryProcess");
                    }
                }
            }

            /// <summary>
            /// Событие, возникающее при изменении свойства
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
            {
                add
                {
                    PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }

                remove
                {
                    PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }
            }

            protected void RaisePropertyChanged(String propertyName)
            {
                PropertyChangedEventHandler propertyChangedEvent = this.PropertyChangedEvent;
                if ((propertyChangedEvent != null))
                {
                    propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                }
            }
        }

        /// <summary>
        /// Наличие у организации старых действующих исполнительных производств
        /// </summary>
        [DataContract(Name = "RiskFactorsInfo.OldActiveExecutoryProcessFactor", Namespace = "")]
        [Serializable()]
        [DebuggerStepThrough()]
        [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
        public class OldActiveExecutoryProcessFactor
            : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        {

            [NonSerialized()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

            [OptionalField()]
            private int CountOfOldActiveExecutoryProcessField;

            [OptionalField()]
            private bool IsOrganizationHaveOldActiveExecutoryProcessField;

            [OptionalField()]
            private OldActiveExecutoryProcessFactor.OldActiveExecutoryProcess[] OldActiveExecutoryProcessesField;

            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private PropertyChangedEventHandler PropertyChangedEvent;

            /// <summary>
            /// ExtensionData
            /// </summary>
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

            /// <summary>
            /// Количество найденных старых действующих исполнительных производств
            /// </summary>
            [DataMember()]
            public int CountOfOldActiveExecutoryProcess
            {
                get
                {
                    return this.CountOfOldActiveExecutoryProcessField;
                }
                set
                {
                    if ((this.CountOfOldActiveExecutoryProcessField.Equals(value) != true))
                    {
                        this.CountOfOldActiveExecutoryProcessField = value;
                        this.RaisePropertyChanged("CountOfOldActiveExecutoryProcess");
                    }
                }
            }

            /// <summary>
            /// Есть ли у организации старые действующие исполнительные производства
            /// </summary>
            [DataMember()]
            public bool IsOrganizationHaveOldActiveExecutoryProcess
            {
                get
                {
                    return this.IsOrganizationHaveOldActiveExecutoryProcessField;
                }
                set
                {
                    if ((this.IsOrganizationHaveOldActiveExecutoryProcessField.Equals(value) != true))
                    {
                        this.IsOrganizationHaveOldActiveExecutoryProcessField = value;
                        this.RaisePropertyChanged("IsOrganizationHaveOldActiveExecutoryProcess");
                    }
                }
            }

            /// <summary>
            /// Старые действующие исполнительные производства
            /// </summary>
            [DataMember()]
            public OldActiveExecutoryProcessFactor.OldActiveExecutoryProcess[] OldActiveExecutoryProcesses
            {
                get
                {
                    return this.OldActiveExecutoryProcessesField;
                }
                set
                {
                    if ((object.ReferenceEquals(this.OldActiveExecutoryProcessesField, value) != true))
                    {
                        this.OldActiveExecutoryProcessesField = value;
                        this.RaisePropertyChanged("OldActiveExecutoryProcesses");
                    }
                }
            }

            /// <summary>
            /// Событие, возникающее при изменении свойства
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
            {
                add
                {
                    PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }

                remove
                {
                    PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                    PropertyChangedEventHandler propertyChanged2;
                    do
                    {
                        propertyChanged2 = propertyChanged;
                        PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                        propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                    }
                    while (propertyChanged != propertyChanged2);
                }
            }

            protected void RaisePropertyChanged(String propertyName)
            {
                PropertyChangedEventHandler propertyChangedEvent = this.PropertyChangedEvent;
                if ((propertyChangedEvent != null))
                {
                    propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                }
            }

            /// <summary>
            /// Старое действующее исполнительное производство
            /// </summary>
            [DataContract(Name = "RiskFactorsInfo.OldActiveExecutoryProcessFactor.OldActiveExecutoryProcess", Namespace = "")]
            [Serializable()]
            [DebuggerStepThrough()]
            [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
            public class OldActiveExecutoryProcess
                : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
            {

                [NonSerialized()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

                [OptionalField()]
                private string ExecutorySubjectNameField;

                [OptionalField()]
                private string ExecutorySumField;

                [OptionalField()]
                private string NumberField;

                [OptionalField()]
                private string OSPAddressField;

                [OptionalField()]
                private System.Nullable<System.DateTime> StartDateField;

                [OptionalField()]
                private System.Nullable<System.DateTime> StartDocumentDateField;

                [OptionalField()]
                private string StartDocumentNumberField;

                [OptionalField()]
                private string StartDocumentTypeField;

                [DebuggerBrowsable(DebuggerBrowsableState.Never)]
                private PropertyChangedEventHandler PropertyChangedEvent;

                /// <summary>
                /// ExtensionData
                /// </summary>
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

                [DataMember()]
                public string ExecutorySubjectName
                {
                    get
                    {
                        return this.ExecutorySubjectNameField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.ExecutorySubjectNameField, value) != true))
                        {
                            this.ExecutorySubjectNameField = value;
                            this.RaisePropertyChanged("ExecutorySubjectName");
                        }
                    }
                }

                [DataMember()]
                public string ExecutorySum
                {
                    get
                    {
                        return this.ExecutorySumField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.ExecutorySumField, value) != true))
                        {
                            this.ExecutorySumField = value;
                            this.RaisePropertyChanged("ExecutorySum");
                        }
                    }
                }

                [DataMember()]
                public string Number
                {
                    get
                    {
                        return this.NumberField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.NumberField, value) != true))
                        {
                            this.NumberField = value;
                            this.RaisePropertyChanged("Number");
                        }
                    }
                }

                [DataMember()]
                public string OSPAddress
                {
                    get
                    {
                        return this.OSPAddressField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.OSPAddressField, value) != true))
                        {
                            this.OSPAddressField = value;
                            this.RaisePropertyChanged("OSPAddress");
                        }
                    }
                }

                [DataMember()]
                public System.Nullable<System.DateTime> StartDate
                {
                    get
                    {
                        return this.StartDateField;
                    }
                    set
                    {
                        if ((this.StartDateField.Equals(value) != true))
                        {
                            this.StartDateField = value;
                            this.RaisePropertyChanged("StartDate");
                        }
                    }
                }

                [DataMember()]
                public System.Nullable<System.DateTime> StartDocumentDate
                {
                    get
                    {
                        return this.StartDocumentDateField;
                    }
                    set
                    {
                        if ((this.StartDocumentDateField.Equals(value) != true))
                        {
                            this.StartDocumentDateField = value;
                            this.RaisePropertyChanged("StartDocumentDate");
                        }
                    }
                }

                [DataMember()]
                public string StartDocumentNumber
                {
                    get
                    {
                        return this.StartDocumentNumberField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.StartDocumentNumberField, value) != true))
                        {
                            this.StartDocumentNumberField = value;
                            this.RaisePropertyChanged("StartDocumentNumber");
                        }
                    }
                }

                [DataMember()]
                public string StartDocumentType
                {
                    get
                    {
                        return this.StartDocumentTypeField;
                    }
                    set
                    {
                        if ((object.ReferenceEquals(this.StartDocumentTypeField, value) != true))
                        {
                            this.StartDocumentTypeField = value;
                            this.RaisePropertyChanged("StartDocumentType");
                        }
                    }
                }

                /// <summary>
                /// Событие, возникающее при изменении свойства
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
                {
                    add
                    {
                        PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                        PropertyChangedEventHandler propertyChanged2;
                        do
                        {
                            propertyChanged2 = propertyChanged;
                            PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged2, value);
                            propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                        }
                        while (propertyChanged != propertyChanged2);
                    }

                    remove
                    {
                        PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                        PropertyChangedEventHandler propertyChanged2;
                        do
                        {
                            propertyChanged2 = propertyChanged;
                            PropertyChangedEventHandler value2 = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged2, value);
                            propertyChanged = Interlocked.CompareExchange(ref this.PropertyChangedEvent, value2, propertyChanged2);
                        }
                        while (propertyChanged != propertyChanged2);
                    }
                }

                protected void RaisePropertyChanged(String propertyName)
                {
                    PropertyChangedEventHandler propertyChangedEvent = this.PropertyChangedEvent;
                    if ((propertyChangedEvent != null))
                    {
                        propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }

        /// <summary>
        /// Участие организации в арбитражных делах преимущественно на стороне ответчика
        /// </summary>
        [DataContract(Name = "RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor", Namespace = "")]
        [Serializable()]
        [DebuggerStepThrough()]
        [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
        public partial class ActsInArbCasesMainlyAsDefendantFactor
            : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        {

            [NonSerialized()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

            [OptionalField()]
            private DefendantRole DefendantField;

            [OptionalField()]
            private bool IsOrganizationActsInArbCasesMainlyAsDefendantField;

            [OptionalField()]
            private PlaintiffRole PlaintiffField;

            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private PropertyChangedEventHandler PropertyChangedEvent;

            /// <summary>
            /// ExtensionData
            /// </summary>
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

            /// <summary>
            /// Участие компании в делах в качестве ответчика
            /// </summary>
            [DataMember()]
            public DefendantRole Defendant
            {
                get
                {
                    return this.DefendantField;
                }
                set
                {
                    if ((object.ReferenceEquals(this.DefendantField, value) != true))
                    {
                        this.DefendantField = value;
                        this.RaisePropertyChanged("Defendant");
                    }
                }
            }

            /// <summary>
            /// Участвует ли организация в арбитражных делах преимущественно как ответчик
            /// </summary>
            [DataMember()]
            public bool IsOrganizationActsInArbCasesMainlyAsDefendant
            {
                get
                {
                    return this.IsOrganizationActsInArbCasesMainlyAsDefendantField;
                }
                set
                {
                    if ((this.IsOrganizationActsInArbCasesMainlyAsDefendantField.Equals(value) != true))
                    {
                        this.IsOrganizationActsInArbCasesMainlyAsDefendantField = value;
                        this.RaisePropertyChanged("IsOrganizationActsInArbCasesMainlyAsDefendant");
                    }
                }
            }

            /// <summary>
            /// Участие компании в делах в качестве истца
            /// </summary>
            [DataMember()]
            public PlaintiffRole Plaintiff
            {
                get
                {
                    return this.PlaintiffField;
                }
                set
                {
                    if ((object.ReferenceEquals(this.PlaintiffField, value) != true))
                    {
                        this.PlaintiffField = value;
                        this.RaisePropertyChanged("Plaintiff");
                    }
                }
            }
        }
    }
}
