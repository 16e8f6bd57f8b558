using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook {

	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), Serializable, DebuggerStepThrough, DataContract(Name = "ФайлДокументСвЮЛСвКФХПредш", Namespace = "")]	
	public class ФайлДокументСвЮЛСвКФХПредш : IExtensibleDataObject, INotifyPropertyChanged {
		
		[NonSerialized]
		private ExtensionDataObject extensionDataField;
		
		[OptionalField()]
		private string ОГРНИПField;
		
		[OptionalField()]
		private СвФЛЕГРЮЛТип СвФЛField;
		
		[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.ComponentModel.PropertyChangedEventHandler PropertyChanged1;
		
		[Browsable(false)]
		public ExtensionDataObject ExtensionData {
			get {
				return this.extensionDataField;
			}
			set {
				this.extensionDataField = value;
			}
		}
		
		[DataMember()]
		public string ОГРНИП {
			get {
				return this.ОГРНИПField;
			}
			set {
				if ((object.ReferenceEquals(this.ОГРНИПField, value) != true)) {
					this.ОГРНИПField = value;
					this.RaisePropertyChanged("ОГРНИП");
				}
			}
		}
		
		[DataMember()]
		public СвФЛЕГРЮЛТип СвФЛ {
			get {
				return this.СвФЛField;
			}
			set {
				if ((object.ReferenceEquals(this.СвФЛField, value) != true)) {
					this.СвФЛField = value;
					this.RaisePropertyChanged("СвФЛ");
				}
			}
		}
		
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			
			add {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
			remove {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
		}
		
		protected void RaisePropertyChanged(string propertyName) {
			System.ComponentModel.PropertyChangedEventHandler PropertyChanged = this.PropertyChanged1;
			if ((PropertyChanged != null)) {
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}
	}
	
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), Serializable, DebuggerStepThrough, DataContract(Name = "ФайлДокументСвЮЛСвПреем", Namespace = "")]	
	public class ФайлДокументСвЮЛСвПреем : IExtensibleDataObject, INotifyPropertyChanged {
		
		[NonSerialized]
		private ExtensionDataObject extensionDataField;
		
		[OptionalField()]
		private string ИННField;
		
		[OptionalField()]
		private string НаимЮЛПолнField;
		
		[OptionalField()]
		private string ОГРНField;
		
		[OptionalField()]
		private ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг СвЮЛсложнРеоргField;
		
		[OptionalField()]
		private ГРНДатаТип ГРНДатаField;
		
		[OptionalField()]
		private ГРНДатаТип ГРНДатаИспрField;
		
		[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.ComponentModel.PropertyChangedEventHandler PropertyChanged1;
		
		[Browsable(false)]
		public ExtensionDataObject ExtensionData {
			get {
				return this.extensionDataField;
			}
			set {
				this.extensionDataField = value;
			}
		}
		
		[DataMember()]
		public string ИНН {
			get {
				return this.ИННField;
			}
			set {
				if ((object.ReferenceEquals(this.ИННField, value) != true)) {
					this.ИННField = value;
					this.RaisePropertyChanged("ИНН");
				}
			}
		}
		
		[DataMember()]
		public string НаимЮЛПолн {
			get {
				return this.НаимЮЛПолнField;
			}
			set {
				if ((object.ReferenceEquals(this.НаимЮЛПолнField, value) != true)) {
					this.НаимЮЛПолнField = value;
					this.RaisePropertyChanged("НаимЮЛПолн");
				}
			}
		}
		
		[DataMember()]
		public string ОГРН {
			get {
				return this.ОГРНField;
			}
			set {
				if ((object.ReferenceEquals(this.ОГРНField, value) != true)) {
					this.ОГРНField = value;
					this.RaisePropertyChanged("ОГРН");
				}
			}
		}
		
		[DataMember()]
		public ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг СвЮЛсложнРеорг {
			get {
				return this.СвЮЛсложнРеоргField;
			}
			set {
				if ((object.ReferenceEquals(this.СвЮЛсложнРеоргField, value) != true)) {
					this.СвЮЛсложнРеоргField = value;
					this.RaisePropertyChanged("СвЮЛсложнРеорг");
				}
			}
		}
		
		[DataMember(Order=4)]
		public ГРНДатаТип ГРНДата {
			get {
				return this.ГРНДатаField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаField, value) != true)) {
					this.ГРНДатаField = value;
					this.RaisePropertyChanged("ГРНДата");
				}
			}
		}
		
		[DataMember(Order=5)]
		public ГРНДатаТип ГРНДатаИспр {
			get {
				return this.ГРНДатаИспрField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true)) {
					this.ГРНДатаИспрField = value;
					this.RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}
		
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			
			add {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
			remove {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
		}
		
		protected void RaisePropertyChanged(string propertyName) {
			System.ComponentModel.PropertyChangedEventHandler PropertyChanged = this.PropertyChanged1;
			if ((PropertyChanged != null)) {
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}
	}
	
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), Serializable, DebuggerStepThrough, DataContract(Name = "ФайлДокументСвЮЛСвЗапЕГРЮЛ", Namespace = "")]	
	public class ФайлДокументСвЮЛСвЗапЕГРЮЛ : IExtensibleDataObject, INotifyPropertyChanged {
		
		[NonSerialized]
		private ExtensionDataObject extensionDataField;
		
		[OptionalField()]
		private string ГРНField;
		
		[OptionalField()]
		private System.DateTime ДатаЗапField;
		
		[OptionalField()]
		private string ИдЗапField;
		
		[OptionalField()]
		private ВидЗапТип ВидЗапField;
		
		[OptionalField()]
		private СвРегОргТип СвРегОргField;
		
		[OptionalField()]
		private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ[] СвЗаявФЛField;
		
		[OptionalField()]
		private ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок[] СведПредДокField;
		
		[OptionalField()]
		private ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид[] СвСвидField;
		
		[OptionalField()]
		private ИдГРНДатаТип ГРНДатаИспрПредField;
		
		[OptionalField()]
		private ИдГРНДатаТип ГРНДатаНедПредField;
		
		[OptionalField()]
		private ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап СвСтатусЗапField;
		
		[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.ComponentModel.PropertyChangedEventHandler PropertyChanged1;
		
		[Browsable(false)]
		public ExtensionDataObject ExtensionData {
			get {
				return this.extensionDataField;
			}
			set {
				this.extensionDataField = value;
			}
		}
		
		[DataMember()]
		public string ГРН {
			get {
				return this.ГРНField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНField, value) != true)) {
					this.ГРНField = value;
					this.RaisePropertyChanged("ГРН");
				}
			}
		}
		
		[DataMember()]
		public System.DateTime ДатаЗап {
			get {
				return this.ДатаЗапField;
			}
			set {
				if ((this.ДатаЗапField.Equals(value) != true)) {
					this.ДатаЗапField = value;
					this.RaisePropertyChanged("ДатаЗап");
				}
			}
		}
		
		[DataMember()]
		public string ИдЗап {
			get {
				return this.ИдЗапField;
			}
			set {
				if ((object.ReferenceEquals(this.ИдЗапField, value) != true)) {
					this.ИдЗапField = value;
					this.RaisePropertyChanged("ИдЗап");
				}
			}
		}
		
		[DataMember(Order=3)]
		public ВидЗапТип ВидЗап {
			get {
				return this.ВидЗапField;
			}
			set {
				if ((object.ReferenceEquals(this.ВидЗапField, value) != true)) {
					this.ВидЗапField = value;
					this.RaisePropertyChanged("ВидЗап");
				}
			}
		}
		
		[DataMember(Order=4)]
		public СвРегОргТип СвРегОрг {
			get {
				return this.СвРегОргField;
			}
			set {
				if ((object.ReferenceEquals(this.СвРегОргField, value) != true)) {
					this.СвРегОргField = value;
					this.RaisePropertyChanged("СвРегОрг");
				}
			}
		}
		
		[DataMember(Order=5)]
		public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ[] СвЗаявФЛ {
			get {
				return this.СвЗаявФЛField;
			}
			set {
				if ((object.ReferenceEquals(this.СвЗаявФЛField, value) != true)) {
					this.СвЗаявФЛField = value;
					this.RaisePropertyChanged("СвЗаявФЛ");
				}
			}
		}
		
		[DataMember(Order=6)]
		public ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок[] СведПредДок {
			get {
				return this.СведПредДокField;
			}
			set {
				if ((object.ReferenceEquals(this.СведПредДокField, value) != true)) {
					this.СведПредДокField = value;
					this.RaisePropertyChanged("СведПредДок");
				}
			}
		}
		
		[DataMember(Order=7)]
		public ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид[] СвСвид {
			get {
				return this.СвСвидField;
			}
			set {
				if ((object.ReferenceEquals(this.СвСвидField, value) != true)) {
					this.СвСвидField = value;
					this.RaisePropertyChanged("СвСвид");
				}
			}
		}
		
		[DataMember(Order=8)]
		public ИдГРНДатаТип ГРНДатаИспрПред {
			get {
				return this.ГРНДатаИспрПредField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаИспрПредField, value) != true)) {
					this.ГРНДатаИспрПредField = value;
					this.RaisePropertyChanged("ГРНДатаИспрПред");
				}
			}
		}
		
		[DataMember(Order=9)]
		public ИдГРНДатаТип ГРНДатаНедПред {
			get {
				return this.ГРНДатаНедПредField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаНедПредField, value) != true)) {
					this.ГРНДатаНедПредField = value;
					this.RaisePropertyChanged("ГРНДатаНедПред");
				}
			}
		}
		
		[DataMember(Order=10)]
		public ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап СвСтатусЗап {
			get {
				return this.СвСтатусЗапField;
			}
			set {
				if ((object.ReferenceEquals(this.СвСтатусЗапField, value) != true)) {
					this.СвСтатусЗапField = value;
					this.RaisePropertyChanged("СвСтатусЗап");
				}
			}
		}
		
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			
			add {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
			remove {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
		}
		
		protected void RaisePropertyChanged(string propertyName) {
			System.ComponentModel.PropertyChangedEventHandler PropertyChanged = this.PropertyChanged1;
			if ((PropertyChanged != null)) {
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}
	}
	
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), Serializable, DebuggerStepThrough, DataContract(Name = "ГРНДатаТип", Namespace = "")]	
	public class ГРНДатаТип : IExtensibleDataObject, INotifyPropertyChanged {
		
		[NonSerialized]
		private ExtensionDataObject extensionDataField;
		
		[OptionalField()]
		private string ГРНField;
		
		[OptionalField()]
		private System.DateTime ДатаЗаписиField;
		
		[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.ComponentModel.PropertyChangedEventHandler PropertyChanged1;
		
		[Browsable(false)]
		public ExtensionDataObject ExtensionData {
			get {
				return this.extensionDataField;
			}
			set {
				this.extensionDataField = value;
			}
		}
		
		[DataMember()]
		public string ГРН {
			get {
				return this.ГРНField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНField, value) != true)) {
					this.ГРНField = value;
					this.RaisePropertyChanged("ГРН");
				}
			}
		}
		
		[DataMember()]
		public System.DateTime ДатаЗаписи {
			get {
				return this.ДатаЗаписиField;
			}
			set {
				if ((this.ДатаЗаписиField.Equals(value) != true)) {
					this.ДатаЗаписиField = value;
					this.RaisePropertyChanged("ДатаЗаписи");
				}
			}
		}
		
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			
			add {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
			remove {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
		}
		
		protected void RaisePropertyChanged(string propertyName) {
			System.ComponentModel.PropertyChangedEventHandler PropertyChanged = this.PropertyChanged1;
			if ((PropertyChanged != null)) {
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}
	}
	
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), Serializable, DebuggerStepThrough, DataContract(Name = "АдрРФЕГРЮЛТип", Namespace = "")]	
	public class АдрРФЕГРЮЛТип : IExtensibleDataObject, INotifyPropertyChanged {
		
		[NonSerialized]
		private ExtensionDataObject extensionDataField;
		
		[OptionalField()]
		private string ДомField;
		
		[OptionalField()]
		private string ИндексField;
		
		[OptionalField()]
		private string КварField;
		
		[OptionalField()]
		private string КодАдрКладрField;
		
		[OptionalField()]
		private string КодРегионField;
		
		[OptionalField()]
		private string КорпусField;
		
		[OptionalField()]
		private РегионТип РегионField;
		
		[OptionalField()]
		private РайонТип РайонField;
		
		[OptionalField()]
		private ГородТип ГородField;
		
		[OptionalField()]
		private НаселПунктТип НаселПунктField;
		
		[OptionalField()]
		private УлицаТип УлицаField;
		
		[OptionalField()]
		private ГРНДатаТип ГРНДатаField;
		
		[OptionalField()]
		private ГРНДатаТип ГРНДатаИспрField;
		
		[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.ComponentModel.PropertyChangedEventHandler PropertyChanged1;
		
		[Browsable(false)]
		public ExtensionDataObject ExtensionData {
			get {
				return this.extensionDataField;
			}
			set {
				this.extensionDataField = value;
			}
		}
		
		[DataMember()]
		public string Дом {
			get {
				return this.ДомField;
			}
			set {
				if ((object.ReferenceEquals(this.ДомField, value) != true)) {
					this.ДомField = value;
					this.RaisePropertyChanged("Дом");
				}
			}
		}
		
		[DataMember()]
		public string Индекс {
			get {
				return this.ИндексField;
			}
			set {
				if ((object.ReferenceEquals(this.ИндексField, value) != true)) {
					this.ИндексField = value;
					this.RaisePropertyChanged("Индекс");
				}
			}
		}
		
		[DataMember()]
		public string Кварт {
			get {
				return this.КварField;
			}
			set {
				if ((object.ReferenceEquals(this.КварField, value) != true)) {
					this.КварField = value;
					this.RaisePropertyChanged("Кварт");
				}
			}
		}
		
		[DataMember()]
		public string КодАдрКладр {
			get {
				return this.КодАдрКладрField;
			}
			set {
				if ((object.ReferenceEquals(this.КодАдрКладрField, value) != true)) {
					this.КодАдрКладрField = value;
					this.RaisePropertyChanged("КодАдрКладр");
				}
			}
		}
		
		[DataMember()]
		public string КодРегион {
			get {
				return this.КодРегионField;
			}
			set {
				if ((object.ReferenceEquals(this.КодРегионField, value) != true)) {
					this.КодРегионField = value;
					this.RaisePropertyChanged("КодРегион");
				}
			}
		}
		
		[DataMember()]
		public string Корпус {
			get {
				return this.КорпусField;
			}
			set {
				if ((object.ReferenceEquals(this.КорпусField, value) != true)) {
					this.КорпусField = value;
					this.RaisePropertyChanged("Корпус");
				}
			}
		}
		
		[DataMember()]
		public РегионТип Регион {
			get {
				return this.РегионField;
			}
			set {
				if ((object.ReferenceEquals(this.РегионField, value) != true)) {
					this.РегионField = value;
					this.RaisePropertyChanged("Регион");
				}
			}
		}
		
		[DataMember(Order=7)]
		public РайонТип Район {
			get {
				return this.РайонField;
			}
			set {
				if ((object.ReferenceEquals(this.РайонField, value) != true)) {
					this.РайонField = value;
					this.RaisePropertyChanged("Район");
				}
			}
		}
		
		[DataMember(Order=8)]
		public ГородТип Город {
			get {
				return this.ГородField;
			}
			set {
				if ((object.ReferenceEquals(this.ГородField, value) != true)) {
					this.ГородField = value;
					this.RaisePropertyChanged("Город");
				}
			}
		}
		
		[DataMember(Order=9)]
		public НаселПунктТип НаселПункт {
			get {
				return this.НаселПунктField;
			}
			set {
				if ((object.ReferenceEquals(this.НаселПунктField, value) != true)) {
					this.НаселПунктField = value;
					this.RaisePropertyChanged("НаселПункт");
				}
			}
		}
		
		[DataMember(Order=10)]
		public УлицаТип Улица {
			get {
				return this.УлицаField;
			}
			set {
				if ((object.ReferenceEquals(this.УлицаField, value) != true)) {
					this.УлицаField = value;
					this.RaisePropertyChanged("Улица");
				}
			}
		}
		
		[DataMember(Order=11)]
		public ГРНДатаТип ГРНДата {
			get {
				return this.ГРНДатаField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаField, value) != true)) {
					this.ГРНДатаField = value;
					this.RaisePropertyChanged("ГРНДата");
				}
			}
		}
		
		[DataMember(Order=12)]
		public ГРНДатаТип ГРНДатаИспр {
			get {
				return this.ГРНДатаИспрField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true)) {
					this.ГРНДатаИспрField = value;
					this.RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}
		
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			
			add {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
			remove {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
		}
		
		protected void RaisePropertyChanged(string propertyName) {
			System.ComponentModel.PropertyChangedEventHandler PropertyChanged = this.PropertyChanged1;
			if ((PropertyChanged != null)) {
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}
	}

	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), Serializable, DebuggerStepThrough, DataContract(Name = "ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛ", Namespace = "")]	
	public class ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛ : IExtensibleDataObject, INotifyPropertyChanged {
		
		[NonSerialized]
		private ExtensionDataObject extensionDataField;
		
		[OptionalField()]
		private ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛПризнОтсутАдресЮЛ ПризнОтсутАдресЮЛField;
		
		[OptionalField()]
		private РешСудТип РешСудНедАдрField;
		
		[OptionalField()]
		private ГРНДатаТип ГРНДатаField;
		
		[OptionalField()]
		private ГРНДатаТип ГРНДатаИспрField;
		
		[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.ComponentModel.PropertyChangedEventHandler PropertyChanged1;
		
		[Browsable(false)]
		public ExtensionDataObject ExtensionData {
			get {
				return this.extensionDataField;
			}
			set {
				this.extensionDataField = value;
			}
		}
		
		[DataMember()]
		public ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛПризнОтсутАдресЮЛ ПризнОтсутАдресЮЛ {
			get {
				return this.ПризнОтсутАдресЮЛField;
			}
			set {
				if ((this.ПризнОтсутАдресЮЛField.Equals(value) != true)) {
					this.ПризнОтсутАдресЮЛField = value;
					this.RaisePropertyChanged("ПризнОтсутАдресЮЛ");
				}
			}
		}
		
		[DataMember()]
		public РешСудТип РешСудНедАдр {
			get {
				return this.РешСудНедАдрField;
			}
			set {
				if ((object.ReferenceEquals(this.РешСудНедАдрField, value) != true)) {
					this.РешСудНедАдрField = value;
					this.RaisePropertyChanged("РешСудНедАдр");
				}
			}
		}
		
		[DataMember(Order=2)]
		public ГРНДатаТип ГРНДата {
			get {
				return this.ГРНДатаField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаField, value) != true)) {
					this.ГРНДатаField = value;
					this.RaisePropertyChanged("ГРНДата");
				}
			}
		}
		
		[DataMember(Order=3)]
		public ГРНДатаТип ГРНДатаИспр {
			get {
				return this.ГРНДатаИспрField;
			}
			set {
				if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true)) {
					this.ГРНДатаИспрField = value;
					this.RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}
		
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			
			add {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
			remove {
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
				System.ComponentModel.PropertyChangedEventHandler PropertyChanged2 = this.PropertyChanged1;
				do {
					PropertyChanged = PropertyChanged2;
					System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(PropertyChanged, value)));
					PropertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChanged1, PropertyChanged3, PropertyChanged);
				} 
				while ((PropertyChanged2 != PropertyChanged));
			}
		}
		
		protected void RaisePropertyChanged(string propertyName) {
			System.ComponentModel.PropertyChangedEventHandler PropertyChanged = this.PropertyChanged1;
			if ((PropertyChanged != null)) {
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
