#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// There are no comments for RiskFactorsInfo in the schema.
    /// </summary>
    public partial class RiskFactorsInfo : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// There are no comments for RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor in
        /// the schema.
        /// </summary>
        public partial class ActsInArbCasesMainlyAsDefendantFactor : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
            
            /// <summary>
            /// This event is separate from the events of the DefendantRole and PlaintiffRole
            /// classes nested below, so subscribing here reports none of their Count or Sum
            /// changes.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
            
            /// <summary>
            /// The setters call this helper with the property name as a string, and it sends the
            /// notification synchronously on the caller's thread with this object as sender.
            /// </summary>
            protected void RaisePropertyChanged(string propertyName) {
                // The event is read into a local first so the null check and the call see the same
                // delegate. If the last handler unsubscribes on another thread between the two,
                // the local still holds the old list and no NullReferenceException is thrown.
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            
            /// <summary>
            /// There are no comments for RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor.DefendantRole
            /// in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor.DefendantRole", Namespace="")]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [global::System.SerializableAttribute()]
            [global::System.Diagnostics.DebuggerStepThroughAttribute()]
            public class DefendantRole : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
                
                /// <summary>
                /// NonSerialized keeps the extension bag out of the [Serializable] formatter path.
                /// Under the data contract serializer it is reached through the ExtensionData
                /// property instead, because the class implements IExtensibleDataObject.
                /// </summary>
                [global::System.NonSerializedAttribute()]
                private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                /// <summary>
                /// OptionalField lets a [Serializable]-style stream that lacks this field still
                /// deserialize. The field is then left at its default of 0, which reads the same as
                /// a real count of zero.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private long CountField;
                
                /// <summary>
                /// Sum is nullable so that "no sum" (null) stays distinct from a sum of 0.0.
                /// Reading Sum.Value while it is null throws InvalidOperationException, so callers
                /// check HasValue first.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<double> SumField;
                
                /// <summary>
                /// On read, the data contract serializer stores here any elements it cannot map to
                /// a DataMember, and on write it emits them again, so data from a newer contract
                /// survives a round trip. Assigning this property raises no PropertyChanged.
                /// </summary>
                public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                /// <summary>
                /// There are no comments for Count in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public long Count {
                    get {
                        return this.CountField;
                    }
                    set {
                        // With Count at 5, setting 5 again changes nothing and raises no event,
                        // while setting 6 stores it and raises "Count" once. This also stops loops
                        // when a two-way binding writes back the value it was just given.
                        if ((this.CountField.Equals(value) != true)) {
                            this.CountField = value;
                            // The name is a literal string, so renaming the property without
                            // changing this string leaves bound listeners watching a name that is
                            // never raised.
                            this.RaisePropertyChanged("Count");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for Sum in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<double> Sum {
                    get {
                        return this.SumField;
                    }
                    set {
                        // Nullable Equals treats two nulls as equal and treats null versus any
                        // number as different, so null over null is silent and null to 0.0 raises
                        // "Sum". Double.Equals also counts NaN as equal to NaN, so writing NaN
                        // over NaN raises nothing, unlike the == operator.
                        if ((this.SumField.Equals(value) != true)) {
                            this.SumField = value;
                            this.RaisePropertyChanged("Sum");
                        }
                    }
                }
                
                /// <summary>
                /// Handlers are held by this instance, so replacing a DefendantRole object with a
                /// new one leaves old subscribers attached to the discarded instance.
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
            
            /// <summary>
            /// There are no comments for RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor.PlaintiffRole
            /// in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor.PlaintiffRole", Namespace="")]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [global::System.SerializableAttribute()]
            [global::System.Diagnostics.DebuggerStepThroughAttribute()]
            public class PlaintiffRole : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
                
                [global::System.NonSerializedAttribute()]
                private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                /// <summary>
                /// This class mirrors DefendantRole field for field, but the two stay separate
                /// types with their own data contract names. Changing the type of Count or Sum in
                /// one does not change the other.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private long CountField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<double> SumField;
                
                public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                /// <summary>
                /// There are no comments for Count in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public long Count {
                    get {
                        return this.CountField;
                    }
                    set {
                        // Count is not checked for sign, so a negative long is stored and
                        // announced like any other value.
                        if ((this.CountField.Equals(value) != true)) {
                            this.CountField = value;
                            this.RaisePropertyChanged("Count");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for Sum in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<double> Sum {
                    get {
                        return this.SumField;
                    }
                    set {
                        // The comparison is exact: 0.1 + 0.2 stored earlier and 0.3 set now differ
                        // in the last bit, so the setter treats them as different and raises
                        // "Sum".
                        if ((this.SumField.Equals(value) != true)) {
                            this.SumField = value;
                            this.RaisePropertyChanged("Sum");
                        }
                    }
                }
                
                /// <summary>
                /// Subscribers here get only PlaintiffRole changes, so a view showing both roles
                /// must subscribe to each instance.
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }
        
        /// <summary>
        /// There are no comments for RiskFactorsInfo.SummOfClaimsFactor in the schema.
        /// </summary>
        [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.SummOfClaimsFactor", Namespace="")]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [global::System.SerializableAttribute()]
        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        public class SummOfClaimsFactor : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
            
            [global::System.NonSerializedAttribute()]
            private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            /// <summary>
            /// This is a plain bool, so when the value is absent from the input it stays false.
            /// Unlike the nullable Sum fields, "not set" and "false" cannot be told apart here.
            /// </summary>
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private bool IsIncomingSummOfClaimsGteOutgoingSummOfClaimsField;
            
            public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            /// <summary>
            /// There are no comments for IsIncomingSummOfClaimsGteOutgoingSummOfClaims in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public bool IsIncomingSummOfClaimsGteOutgoingSummOfClaims {
                get {
                    return this.IsIncomingSummOfClaimsGteOutgoingSummOfClaimsField;
                }
                set {
                    // Only a flip between true and false raises the event; assigning the current
                    // value is silent.
                    if ((this.IsIncomingSummOfClaimsGteOutgoingSummOfClaimsField.Equals(value) != true)) {
                        this.IsIncomingSummOfClaimsGteOutgoingSummOfClaimsField = value;
                        // This string must match the property name exactly, because listeners
                        // filter on it.
                        this.RaisePropertyChanged("IsIncomingSummOfClaimsGteOutgoingSummOfClaims");
                    }
                }
            }
            
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
            
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
        }
        
        /// <summary>
        /// There are no comments for RiskFactorsInfo.ClaimLoadFactor in the schema.
        /// </summary>
        [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.ClaimLoadFactor", Namespace="")]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [global::System.SerializableAttribute()]
        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        public class ClaimLoadFactor : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
            
            [global::System.NonSerializedAttribute()]
            private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            /// <summary>
            /// The field defaults to false before deserialization or when the member is missing
            /// from the data, so false also covers records that never carried this flag.
            /// </summary>
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private bool IsSignificantlyIncreaseOfClaimLoadField;
            
            public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            /// <summary>
            /// There are no comments for IsSignificantlyIncreaseOfClaimLoad in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public bool IsSignificantlyIncreaseOfClaimLoad {
                get {
                    return this.IsSignificantlyIncreaseOfClaimLoadField;
                }
                set {
                    // Bool Equals compares by value, so true over true is silent and false over
                    // true raises "IsSignificantlyIncreaseOfClaimLoad" once.
                    if ((this.IsSignificantlyIncreaseOfClaimLoadField.Equals(value) != true)) {
                        this.IsSignificantlyIncreaseOfClaimLoadField = value;
                        this.RaisePropertyChanged("IsSignificantlyIncreaseOfClaimLoad");
                    }
                }
            }
            
            /// <summary>
            /// Handlers see the new value already stored when they run, because each setter assigns
            /// the field before calling RaisePropertyChanged.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
            
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
        }

        /// <summary>
        /// There are no comments for RiskFactorsInfo.StatusInfo in the schema.
        /// </summary>
        [global::System.Runtime.Serialization.DataContractAttribute(Name = "RiskFactorsInfo.StatusInfo", Namespace = "")]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [global::System.SerializableAttribute()]
        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        public class StatusInfo : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged
        {

            [global::System.NonSerializedAttribute()]
            private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;

            /// <summary>
            /// Code is a nullable enum, so null stands for no code, separate from the enum's
            /// default value of 0.
            /// </summary>
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private System.Nullable<RiskFactorsInfoStatusInfoStatusCode> CodeField;

            /// <summary>
            /// Name is stored independently of Code, and nothing here keeps the two consistent, so
            /// a caller that changes one must set the other itself.
            /// </summary>
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private string NameField;

            /// <summary>
            /// This holds only what the StatusInfo contract does not name, meaning anything besides
            /// Code and Name found in the element.
            /// </summary>
            public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData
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
            /// There are no comments for Code in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public System.Nullable<RiskFactorsInfoStatusInfoStatusCode> Code
            {
                get
                {
                    return this.CodeField;
                }
                set
                {
                    // With a nullable enum, null over null is silent, null to a code or a code to
                    // null raises "Code", and two equal codes are silent. Codes compare by their
                    // underlying number.
                    if ((this.CodeField.Equals(value) != true))
                    {
                        this.CodeField = value;
                        this.RaisePropertyChanged("Code");
                    }
                }
            }

            /// <summary>
            /// There are no comments for Name in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public string Name
            {
                get
                {
                    return this.NameField;
                }
                set
                {
                    // Strings are compared by reference, not by text. Assigning a new string with
                    // the same characters raises "Name" again, while re-assigning the same
                    // instance or null over null does not.
                    if ((object.ReferenceEquals(this.NameField, value) != true))
                    {
                        this.NameField = value;
                        this.RaisePropertyChanged("Name");
                    }
                }
            }

            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

            /// <summary>
            /// This is invoked only from the Code and Name setters in this class, after the field
            /// has been updated.
            /// </summary>
            protected void RaisePropertyChanged(string propertyName)
            {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if ((propertyChanged != null))
                {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
        }

        /// <summary>
        /// There are no comments for RiskFactorsInfo.MassPhonesFactor in the schema.
        /// </summary>
        [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassPhonesFactor", Namespace="")]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [global::System.SerializableAttribute()]
        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        public partial class MassPhonesFactor : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
            
            [global::System.NonSerializedAttribute()]
            private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            /// <summary>
            /// The Cb and Ms slots share the type MassPhoneInfo but hold independent objects, and
            /// either may be null when the data omits it.
            /// </summary>
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassPhonesFactor.MassPhoneInfo MassPhonesCbField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassPhonesFactor.MassPhoneInfo MassPhonesMsField;
            
            /// <summary>
            /// Unknown members at this level are kept here, separate from those each nested
            /// MassPhoneInfo keeps in its own ExtensionData.
            /// </summary>
            public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            /// <summary>
            /// There are no comments for MassPhonesCb in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassPhonesFactor.MassPhoneInfo MassPhonesCb {
                get {
                    return this.MassPhonesCbField;
                }
                set {
                    // Replacing the slot with a new MassPhoneInfo raises "MassPhonesCb" even if
                    // its contents match. Changing IsMassPhones or MassPhones on the existing
                    // object raises only that child's event, not this one.
                    if ((object.ReferenceEquals(this.MassPhonesCbField, value) != true)) {
                        this.MassPhonesCbField = value;
                        this.RaisePropertyChanged("MassPhonesCb");
                    }
                }
            }
            
            /// <summary>
            /// There are no comments for MassPhonesMs in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassPhonesFactor.MassPhoneInfo MassPhonesMs {
                get {
                    return this.MassPhonesMsField;
                }
                set {
                    // This follows the same rule as MassPhonesCb, and each slot notifies under its
                    // own name, so a listener can tell which set was replaced.
                    if ((object.ReferenceEquals(this.MassPhonesMsField, value) != true)) {
                        this.MassPhonesMsField = value;
                        this.RaisePropertyChanged("MassPhonesMs");
                    }
                }
            }
            
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
            
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            
            /// <summary>
            /// There are no comments for RiskFactorsInfo.MassPhonesFactor.MassPhoneInfo in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassPhonesFactor.MassPhoneInfo", Namespace="")]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [global::System.SerializableAttribute()]
            [global::System.Diagnostics.DebuggerStepThroughAttribute()]
            public class MassPhoneInfo : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
                
                [global::System.NonSerializedAttribute()]
                private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                /// <summary>
                /// The flag sits next to the phone list, but this class does not derive it from the
                /// array. IsMassPhones can be true with a null or empty MassPhones, and the
                /// reverse.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private bool IsMassPhonesField;
                
                /// <summary>
                /// This array of phones may be null, so consumers guard against null before
                /// indexing or iterating.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private RiskFactorsInfo.MassPhonesFactor.MassPhone[] MassPhonesField;
                
                /// <summary>
                /// This holds unmapped elements found inside a MassPhoneInfo element. Copying the
                /// other fields to a new object without copying this drops those elements on the
                /// next write.
                /// </summary>
                public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                /// <summary>
                /// There are no comments for IsMassPhones in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public bool IsMassPhones {
                    get {
                        return this.IsMassPhonesField;
                    }
                    set {
                        if ((this.IsMassPhonesField.Equals(value) != true)) {
                            this.IsMassPhonesField = value;
                            this.RaisePropertyChanged("IsMassPhones");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for MassPhones in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public RiskFactorsInfo.MassPhonesFactor.MassPhone[] MassPhones {
                    get {
                        return this.MassPhonesField;
                    }
                    set {
                        // The array is compared by reference, so writing MassPhones[0] = x in
                        // place raises nothing. To notify listeners, assign a new array, which
                        // raises "MassPhones" even when every element is unchanged.
                        if ((object.ReferenceEquals(this.MassPhonesField, value) != true)) {
                            this.MassPhonesField = value;
                            this.RaisePropertyChanged("MassPhones");
                        }
                    }
                }
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
            
            /// <summary>
            /// There are no comments for RiskFactorsInfo.MassPhonesFactor.MassPhone in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassPhonesFactor.MassPhone", Namespace="")]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [global::System.SerializableAttribute()]
            [global::System.Diagnostics.DebuggerStepThroughAttribute()]
            public class MassPhone : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
                
                [global::System.NonSerializedAttribute()]
                private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                /// <summary>
                /// Count is an int here, while the role classes use long, so values above
                /// 2,147,483,647 do not fit. Nothing ties Count to Organizations.Length: a Count of
                /// 7 with a three-element Organizations array is accepted.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private int CountField;
                
                /// <summary>
                /// This lists the organizations reachable from this phone. Like MassPhones, it may
                /// be null and is compared by reference when set.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private RiskFactorsInfo.MassPhonesFactor.Organization[] OrganizationsField;
                
                /// <summary>
                /// The value is stored as received, and the setter applies no formatting or
                /// validation, so two spellings of one number remain different strings.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string PhoneNumberField;
                
                public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                /// <summary>
                /// There are no comments for Count in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public int Count {
                    get {
                        return this.CountField;
                    }
                    set {
                        // The guard skips equal values, and a negative count is stored as given
                        // because no range check is made.
                        if ((this.CountField.Equals(value) != true)) {
                            this.CountField = value;
                            this.RaisePropertyChanged("Count");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for Organizations in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public RiskFactorsInfo.MassPhonesFactor.Organization[] Organizations {
                    get {
                        return this.OrganizationsField;
                    }
                    set {
                        // Adding an organization takes a new, longer array, because an array's
                        // length is fixed and in-place edits are not reported.
                        if ((object.ReferenceEquals(this.OrganizationsField, value) != true)) {
                            this.OrganizationsField = value;
                            this.RaisePropertyChanged("Organizations");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for PhoneNumber in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string PhoneNumber {
                    get {
                        return this.PhoneNumberField;
                    }
                    set {
                        // Null is a valid value: setting null over a number raises "PhoneNumber",
                        // and null over null does not.
                        if ((object.ReferenceEquals(this.PhoneNumberField, value) != true)) {
                            this.PhoneNumberField = value;
                            this.RaisePropertyChanged("PhoneNumber");
                        }
                    }
                }
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
            
            /// <summary>
            /// There are no comments for RiskFactorsInfo.MassPhonesFactor.Organization in the schema.
            /// </summary>
            [global::System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassPhonesFactor.Organization", Namespace="")]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [global::System.SerializableAttribute()]
            [global::System.Diagnostics.DebuggerStepThroughAttribute()]
            public partial class Organization : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
                
                [global::System.NonSerializedAttribute()]
                private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                /// <summary>
                /// Organization fields are free-form strings, and empty, null and whitespace values
                /// pass through the setters unchanged.
                /// </summary>
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string AddressField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string InnField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string NameField;
                
                public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                /// <summary>
                /// There are no comments for Address in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Address {
                    get {
                        return this.AddressField;
                    }
                    set {
                        // Loading the same Address text from a second deserialization yields a new
                        // string instance, so the reference comparison makes re-applying it raise
                        // "Address".
                        if ((object.ReferenceEquals(this.AddressField, value) != true)) {
                            this.AddressField = value;
                            this.RaisePropertyChanged("Address");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for Inn in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Inn {
                    get {
                        return this.InnField;
                    }
                    set {
                        // Setting Inn raises only "Inn" and leaves Name and Address untouched, so
                        // a caller switching a record to another organization must set all three.
                        if ((object.ReferenceEquals(this.InnField, value) != true)) {
                            this.InnField = value;
                            this.RaisePropertyChanged("Inn");
                        }
                    }
                }
                
                /// <summary>
                /// There are no comments for Name in the schema.
                /// </summary>
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Name {
                    get {
                        return this.NameField;
                    }
                    set {
                        // The MassPhone that holds this Organization does not see a change here,
                        // because that parent's Organizations setter reacts only to a new array
                        // reference.
                        if ((object.ReferenceEquals(this.NameField, value) != true)) {
                            this.NameField = value;
                            this.RaisePropertyChanged("Name");
                        }
                    }
                }
            }
        }
    }
}

#pragma warning restore 1591
