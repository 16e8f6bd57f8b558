using System;
using System.Collections.Generic;
using System.Diagnostics;
using OBVEVO.CaseBook.CaseBook;

namespace OBVEVO.CaseBook.CaseBook
{
    [DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "RiskFactorsRequest", Namespace = "")]
    [Serializable()]
    public partial class RiskFactorsRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InnField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OgrnField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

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

        [System.Runtime.Serialization.DataMemberAttribute()]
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

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent2 = this.PropertyChangedEvent;
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent3;
                do
                {
                    PropertyChangedEvent3 = PropertyChangedEvent2;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent4 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChangedEvent3, value)));
                    PropertyChangedEvent2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, PropertyChangedEvent4, PropertyChangedEvent3);
                }
                while ((PropertyChangedEvent2 != PropertyChangedEvent3));
            }
            remove
            {
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent2 = this.PropertyChangedEvent;
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent3;
                do
                {
                    PropertyChangedEvent3 = PropertyChangedEvent2;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent4 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChangedEvent3, value)));
                    PropertyChangedEvent2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, PropertyChangedEvent4, PropertyChangedEvent3);
                }
                while ((PropertyChangedEvent2 != PropertyChangedEvent3));
            }
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    } 
}
