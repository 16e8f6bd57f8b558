using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
	[DebuggerStepThrough]
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
	[DataContract(Name = "ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
	[Serializable]
	public class ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1 : IExtensibleDataObject, INotifyPropertyChanged
	{
		public ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1()
		{
		}

		[Browsable(false)]
		public ExtensionDataObject ExtensionData
		{
			get
			{
				return extensionDataField;
			}
			set
			{
				extensionDataField = value;
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДата
		{
			get
			{
				return ГРНДатаField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаField, value))
				{
					ГРНДатаField = value;
					RaisePropertyChanged("ГРНДата");
				}
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДатаИспр
		{
			get
			{
				return ГРНДатаИспрField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаИспрField, value))
				{
					ГРНДатаИспрField = value;
					RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}

		[DataMember]
		public DateTime? ДатаРег
		{
			get
			{
				return ДатаРегField;
			}
			set
			{
				if (!Nullable<DateTime>.Equals(ДатаРегField, value))
				{
					ДатаРегField = value;
					RaisePropertyChanged("ДатаРег");
				}
			}
		}

		[DataMember]
		public string НаимРО
		{
			get
			{
				return НаимРОField;
			}
			set
			{
				if (!ReferenceEquals(НаимРОField, value))
				{
					НаимРОField = value;
					RaisePropertyChanged("НаимРО");
				}
			}
		}

		[DataMember]
		public string РегНом
		{
			get
			{
				return РегНомField;
			}
			set
			{
				if (!ReferenceEquals(РегНомField, value))
				{
					РегНомField = value;
					RaisePropertyChanged("РегНом");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void RaisePropertyChanged(string propertyName)
		{
			PropertyChangedEventHandler propertyChanged = PropertyChanged;
			if (propertyChanged != null)
			{
				propertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		[NonSerialized]
		private ExtensionDataObject extensionDataField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаИспрField;

		[OptionalField]
		private DateTime? ДатаРегField;

		[OptionalField]
		private string НаимРОField;

		[OptionalField]
		private string РегНомField;
	}
	[DebuggerStepThrough]
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
	[DataContract(Name = "ФайлДокументСвЮЛСведДолжнФЛСвДолжн", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
	[Serializable]
	public class ФайлДокументСвЮЛСведДолжнФЛСвДолжн1 : IExtensibleDataObject, INotifyPropertyChanged
	{
		public ФайлДокументСвЮЛСведДолжнФЛСвДолжн1()
		{
		}

		[Browsable(false)]
		public ExtensionDataObject ExtensionData
		{
			get
			{
				return extensionDataField;
			}
			set
			{
				extensionDataField = value;
			}
		}

		[DataMember]
		public string ВидДолжн
		{
			get
			{
				return ВидДолжнField;
			}
			set
			{
				if (!ReferenceEquals(ВидДолжнField, value))
				{
					ВидДолжнField = value;
					RaisePropertyChanged("ВидДолжн");
				}
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДата
		{
			get
			{
				return ГРНДатаField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаField, value))
				{
					ГРНДатаField = value;
					RaisePropertyChanged("ГРНДата");
				}
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДатаИспр
		{
			get
			{
				return ГРНДатаИспрField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаИспрField, value))
				{
					ГРНДатаИспрField = value;
					RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}

		[DataMember]
		public string НаимВидДолжн
		{
			get
			{
				return НаимВидДолжнField;
			}
			set
			{
				if (!ReferenceEquals(НаимВидДолжнField, value))
				{
					НаимВидДолжнField = value;
					RaisePropertyChanged("НаимВидДолжн");
				}
			}
		}

		[DataMember]
		public string НаимДолжн
		{
			get
			{
				return НаимДолжнField;
			}
			set
			{
				if (!ReferenceEquals(НаимДолжнField, value))
				{
					НаимДолжнField = value;
					RaisePropertyChanged("НаимДолжн");
				}
			}
		}

		[DataMember]
		public string ОГРНИП
		{
			get
			{
				return ОГРНИПField;
			}
			set
			{
				if (!ReferenceEquals(ОГРНИПField, value))
				{
					ОГРНИПField = value;
					RaisePropertyChanged("ОГРНИП");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void RaisePropertyChanged(string propertyName)
		{
			PropertyChangedEventHandler propertyChanged = PropertyChanged;
			if (propertyChanged != null)
			{
				propertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		[NonSerialized]
		private ExtensionDataObject extensionDataField;

		[OptionalField]
		private string ВидДолжнField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаИспрField;

		[OptionalField]
		private string НаимВидДолжнField;

		[OptionalField]
		private string НаимДолжнField;

		[OptionalField]
		private string ОГРНИПField;
	}
	[DebuggerStepThrough]
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
	[DataContract(Name = "ФайлДокументСвЮЛСведДолжнФЛСвДискв", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
	[Serializable]
	public class ФайлДокументСвЮЛСведДолжнФЛСвДискв1 : IExtensibleDataObject, INotifyPropertyChanged
	{
		public ФайлДокументСвЮЛСведДолжнФЛСвДискв1()
		{
		}

		[Browsable(false)]
		public ExtensionDataObject ExtensionData
		{
			get
			{
				return extensionDataField;
			}
			set
			{
				extensionDataField = value;
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДата
		{
			get
			{
				return ГРНДатаField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаField, value))
				{
					ГРНДатаField = value;
					RaisePropertyChanged("ГРНДата");
				}
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДатаИспр
		{
			get
			{
				return ГРНДатаИспрField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаИспрField, value))
				{
					ГРНДатаИспрField = value;
					RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}

		[DataMember]
		public DateTime? ДатаНачДискв
		{
			get
			{
				return ДатаНачДисквField;
			}
			set
			{
				if (!Nullable<DateTime>.Equals(ДатаНачДисквField, value))
				{
					ДатаНачДисквField = value;
					RaisePropertyChanged("ДатаНачДискв");
				}
			}
		}

		[DataMember]
		public DateTime? ДатаОкончДискв
		{
			get
			{
				return ДатаОкончДисквField;
			}
			set
			{
				if (!Nullable<DateTime>.Equals(ДатаОкончДисквField, value))
				{
					ДатаОкончДисквField = value;
					RaisePropertyChanged("ДатаОкончДискв");
				}
			}
		}

		[DataMember]
		public DateTime? ДатаРеш
		{
			get
			{
				return ДатаРешField;
			}
			set
			{
				if (!Nullable<DateTime>.Equals(ДатаРешField, value))
				{
					ДатаРешField = value;
					RaisePropertyChanged("ДатаРеш");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void RaisePropertyChanged(string propertyName)
		{
			PropertyChangedEventHandler propertyChanged = PropertyChanged;
			if (propertyChanged != null)
			{
				propertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		[NonSerialized]
		private ExtensionDataObject extensionDataField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаИспрField;

		[OptionalField]
		private DateTime? ДатаНачДисквField;

		[OptionalField]
		private DateTime? ДатаОкончДисквField;

		[OptionalField]
		private DateTime? ДатаРешField;
	}
	[DebuggerStepThrough]
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
	[DataContract(Name = "ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
	[Serializable]
	public class ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ : IExtensibleDataObject, INotifyPropertyChanged
	{
		public ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ()
		{
		}

		[Browsable(false)]
		public ExtensionDataObject ExtensionData
		{
			get
			{
				return extensionDataField;
			}
			set
			{
				extensionDataField = value;
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДата
		{
			get
			{
				return ГРНДатаField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаField, value))
				{
					ГРНДатаField = value;
					RaisePropertyChanged("ГРНДата");
				}
			}
		}

		[DataMember]
		public ГРНДатаТип1 ГРНДатаИспр
		{
			get
			{
				return ГРНДатаИспрField;
			}
			set
			{
				if (!ReferenceEquals(ГРНДатаИспрField, value))
				{
					ГРНДатаИспрField = value;
					RaisePropertyChanged("ГРНДатаИспр");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛПризнНедДанДолжнФЛ ПризнНедДанДолжнФЛ
		{
			get
			{
				return ПризнНедДанДолжнФЛField;
			}
			set
			{
				if (!ПризнНедДанДолжнФЛField.Equals(value))
				{
					ПризнНедДанДолжнФЛField = value;
					RaisePropertyChanged("ПризнНедДанДолжнФЛ");
				}
			}
		}

		[DataMember]
		public РешСудТип1 РешСудНедДанДолжнФЛ
		{
			get
			{
				return РешСудНедДанДолжнФЛField;
			}
			set
			{
				if (!ReferenceEquals(РешСудНедДанДолжнФЛField, value))
				{
					РешСудНедДанДолжнФЛField = value;
					RaisePropertyChanged("РешСудНедДанДолжнФЛ");
				}
			}
		}

		[DataMember]
		public string ТекстНедДанДолжнФЛ
		{
			get
			{
				return ТекстНедДанДолжнФЛField;
			}
			set
			{
				if (!ReferenceEquals(ТекстНедДанДолжнФЛField, value))
				{
					ТекстНедДанДолжнФЛField = value;
					RaisePropertyChanged("ТекстНедДанДолжнФЛ");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void RaisePropertyChanged(string propertyName)
		{
			PropertyChangedEventHandler propertyChanged = PropertyChanged;
			if (propertyChanged != null)
			{
				propertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		[NonSerialized]
		private ExtensionDataObject extensionDataField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаField;

		[OptionalField]
		private ГРНДатаТип1 ГРНДатаИспрField;

		[OptionalField]
		private ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛПризнНедДанДолжнФЛ ПризнНедДанДолжнФЛField;

		[OptionalField]
		private РешСудТип1 РешСудНедДанДолжнФЛField;

		[OptionalField]
		private string ТекстНедДанДолжнФЛField;
	}
	[DebuggerStepThrough]
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
	[DataContract(Name = "ФайлДокументСвИП", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
	[Serializable]
	public class ФайлДокументСвИП : IExtensibleDataObject, INotifyPropertyChanged
	{
		public ФайлДокументСвИП()
		{
		}

		[Browsable(false)]
		public ExtensionDataObject ExtensionData
		{
			get
			{
				return extensionDataField;
			}
			set
			{
				extensionDataField = value;
			}
		}

		[DataMember]
		public DateTime? ДатаВып
		{
			get
			{
				return ДатаВыпField;
			}
			set
			{
				if (!Nullable<DateTime>.Equals(ДатаВыпField, value))
				{
					ДатаВыпField = value;
					RaisePropertyChanged("ДатаВып");
				}
			}
		}

		[DataMember]
		public DateTime? ДатаОГРНИП
		{
			get
			{
				return ДатаОГРНИПField;
			}
			set
			{
				if (!Nullable<DateTime>.Equals(ДатаОГРНИПField, value))
				{
					ДатаОГРНИПField = value;
					RaisePropertyChanged("ДатаОГРНИП");
				}
			}
		}

		[DataMember]
		public string ИННФЛ
		{
			get
			{
				return ИННФЛField;
			}
			set
			{
				if (!ReferenceEquals(ИННФЛField, value))
				{
					ИННФЛField = value;
					RaisePropertyChanged("ИННФЛ");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПКодВидИП КодВидИП
		{
			get
			{
				return КодВидИПField;
			}
			set
			{
				if (!КодВидИПField.Equals(value))
				{
					КодВидИПField = value;
					RaisePropertyChanged("КодВидИП");
				}
			}
		}

		[DataMember]
		public string НаимВидИП
		{
			get
			{
				return НаимВидИПField;
			}
			set
			{
				if (!ReferenceEquals(НаимВидИПField, value))
				{
					НаимВидИПField = value;
					RaisePropertyChanged("НаимВидИП");
				}
			}
		}

		[DataMember]
		public string ОГРНИП
		{
			get
			{
				return ОГРНИПField;
			}
			set
			{
				if (!ReferenceEquals(ОГРНИПField, value))
				{
					ОГРНИПField = value;
					RaisePropertyChanged("ОГРНИП");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвАдрМЖ СвАдрМЖ
		{
			get
			{
				return СвАдрМЖField;
			}
			set
			{
				if (!ReferenceEquals(СвАдрМЖField, value))
				{
					СвАдрМЖField = value;
					RaisePropertyChanged("СвАдрМЖ");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвАдрЭлПочты СвАдрЭлПочты
		{
			get
			{
				return СвАдрЭлПочтыField;
			}
			set
			{
				if (!ReferenceEquals(СвАдрЭлПочтыField, value))
				{
					СвАдрЭлПочтыField = value;
					RaisePropertyChanged("СвАдрЭлПочты");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвГражд СвГражд
		{
			get
			{
				return СвГраждField;
			}
			set
			{
				if (!ReferenceEquals(СвГраждField, value))
				{
					СвГраждField = value;
					RaisePropertyChanged("СвГражд");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвЗапЕГРИП[] СвЗапЕГРИП
		{
			get
			{
				return СвЗапЕГРИПField;
			}
			set
			{
				if (!ReferenceEquals(СвЗапЕГРИПField, value))
				{
					СвЗапЕГРИПField = value;
					RaisePropertyChanged("СвЗапЕГРИП");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвЛицензия[] СвЛицензия
		{
			get
			{
				return СвЛицензияField;
			}
			set
			{
				if (!ReferenceEquals(СвЛицензияField, value))
				{
					СвЛицензияField = value;
					RaisePropertyChanged("СвЛицензия");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвОКВЭД СвОКВЭД
		{
			get
			{
				return СвОКВЭДField;
			}
			set
			{
				if (!ReferenceEquals(СвОКВЭДField, value))
				{
					СвОКВЭДField = value;
					RaisePropertyChanged("СвОКВЭД");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвПравЖитРФ СвПравЖитРФ
		{
			get
			{
				return СвПравЖитРФField;
			}
			set
			{
				if (!ReferenceEquals(СвПравЖитРФField, value))
				{
					СвПравЖитРФField = value;
					RaisePropertyChanged("СвПравЖитРФ");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвПрекращ СвПрекращ
		{
			get
			{
				return СвПрекращField;
			}
			set
			{
				if (!ReferenceEquals(СвПрекращField, value))
				{
					СвПрекращField = value;
					RaisePropertyChanged("СвПрекращ");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвРегИП СвРегИП
		{
			get
			{
				return СвРегИПField;
			}
			set
			{
				if (!ReferenceEquals(СвРегИПField, value))
				{
					СвРегИПField = value;
					RaisePropertyChanged("СвРегИП");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвРегОрг СвРегОрг
		{
			get
			{
				return СвРегОргField;
			}
			set
			{
				if (!ReferenceEquals(СвРегОргField, value))
				{
					СвРегОргField = value;
					RaisePropertyChanged("СвРегОрг");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвРегПФ СвРегПФ
		{
			get
			{
				return СвРегПФField;
			}
			set
			{
				if (!ReferenceEquals(СвРегПФField, value))
				{
					СвРегПФField = value;
					RaisePropertyChanged("СвРегПФ");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвРегФСС СвРегФСС
		{
			get
			{
				return СвРегФССField;
			}
			set
			{
				if (!ReferenceEquals(СвРегФССField, value))
				{
					СвРегФССField = value;
					RaisePropertyChanged("СвРегФСС");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвРожд СвРожд
		{
			get
			{
				return СвРождField;
			}
			set
			{
				if (!ReferenceEquals(СвРождField, value))
				{
					СвРождField = value;
					RaisePropertyChanged("СвРожд");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвСтатус СвСтатус
		{
			get
			{
				return СвСтатусField;
			}
			set
			{
				if (!ReferenceEquals(СвСтатусField, value))
				{
					СвСтатусField = value;
					RaisePropertyChanged("СвСтатус");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвУдЛичнФЛ СвУдЛичнФЛ
		{
			get
			{
				return СвУдЛичнФЛField;
			}
			set
			{
				if (!ReferenceEquals(СвУдЛичнФЛField, value))
				{
					СвУдЛичнФЛField = value;
					RaisePropertyChanged("СвУдЛичнФЛ");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвУчетНО СвУчетНО
		{
			get
			{
				return СвУчетНОField;
			}
			set
			{
				if (!ReferenceEquals(СвУчетНОField, value))
				{
					СвУчетНОField = value;
					RaisePropertyChanged("СвУчетНО");
				}
			}
		}

		[DataMember]
		public ФайлДокументСвИПСвФЛ СвФЛ
		{
			get
			{
				return СвФЛField;
			}
			set
			{
				if (!ReferenceEquals(СвФЛField, value))
				{
					СвФЛField = value;
					RaisePropertyChanged("СвФЛ");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void RaisePropertyChanged(string propertyName)
		{
			PropertyChangedEventHandler propertyChanged = PropertyChanged;
			if (propertyChanged != null)
			{
				propertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		[NonSerialized]
		private ExtensionDataObject extensionDataField;

		[OptionalField]
		private DateTime? ДатаВыпField;

		[OptionalField]
		private DateTime? ДатаОГРНИПField;

		[OptionalField]
		private string ИННФЛField;

		[OptionalField]
		private ФайлДокументСвИПКодВидИП КодВидИПField;

		[OptionalField]
		private string НаимВидИПField;

		[OptionalField]
		private string ОГРНИПField;

		[OptionalField]
		private ФайлДокументСвИПСвАдрМЖ СвАдрМЖField;

		[OptionalField]
		private ФайлДокументСвИПСвАдрЭлПочты СвАдрЭлПочтыField;

		[OptionalField]
		private ФайлДокументСвИПСвГражд СвГраждField;

		[OptionalField]
		private ФайлДокументСвИПСвЗапЕГРИП[] СвЗапЕГРИПField;

		[OptionalField]
		private ФайлДокументСвИПСвЛицензия[] СвЛицензияField;

		[OptionalField]
		private ФайлДокументСвИПСвОКВЭД СвОКВЭДField;

		[OptionalField]
		private ФайлДокументСвИПСвПравЖитРФ СвПравЖитРФField;

		[OptionalField]
		private ФайлДокументСвИПСвПрекращ СвПрекращField;

		[OptionalField]
		private ФайлДокументСвИПСвРегИП СвРегИПField;

		[OptionalField]
		private ФайлДокументСвИПСвРегОрг СвРегОргField;

		[OptionalField]
		private ФайлДокументСвИПСвРегПФ СвРегПФField;

		[OptionalField]
		private ФайлДокументСвИПСвРегФСС СвРегФССField;

		[OptionalField]
		private ФайлДокументСвИПСвРожд СвРождField;

		[OptionalField]
		private ФайлДокументСвИПСвСтатус СвСтатусField;

		[OptionalField]
		private ФайлДокументСвИПСвУдЛичнФЛ СвУдЛичнФЛField;

		[OptionalField]
		private ФайлДокументСвИПСвУчетНО СвУчетНОField;

		[OptionalField]
		private ФайлДокументСвИПСвФЛ СвФЛField;
	}
	[DebuggerStepThrough]
	[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
	[DataContract(Name = "ФайлДокументСвИПСвАдрМЖ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
	[Serializable]
	public class ФайлДокументСвИПСвАдрМЖ : IExtensibleDataObject, INotifyPropertyChanged
	{
		public ФайлДокументСвИПСвАдрМЖ()
		{
		}

		[Browsable(false)]
		public ExtensionDataObject ExtensionData
		{
			get
			{
				return extensionDataField;
			}
			set
			{
				extensionDataField = value;
			}
		}

		[DataMember]
		public АдрРФТипВып АдресРФ
		{
			get
			{
				return АдресРФField;
			}
			set
			{
				if (!ReferenceEquals(АдресРФField, value))
				{
					АдресРФField = value;
					RaisePropertyChanged("АдресРФ");
				}
			}
		}

		[DataMember]
		public ГРНИПДатаТип ГРНИПДата
		{
			get
			{
				return ГРНИПДатаField;
			}
			set
			{
				if (!ReferenceEquals(ГРНИПДатаField, value))
				{
					ГРНИПДатаField = value;
					RaisePropertyChanged("ГРНИПДата");
				}
			}
		}

		[DataMember]
		public ГРНИПДатаТип ГРНИПДатаИспр
		{
			get
			{
				return ГРНИПДатаИспрField;
			}
			set
			{
				if (!ReferenceEquals(ГРНИПДатаИспрField, value))
				{
					ГРНИПДатаИспрField = value;
					RaisePropertyChanged("ГРНИПДатаИспр");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void RaisePropertyChanged(string propertyName)
		{
			PropertyChangedEventHandler propertyChanged = PropertyChanged;
			if (propertyChanged != null)
			{
				propertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		[NonSerialized]
		private ExtensionDataObject extensionDataField;

		[OptionalField]
		private АдрРФТипВып АдресРФField;

		[OptionalField]
		private ГРНИПДатаТип ГРНИПДатаField;

		[OptionalField]
		private ГРНИПДатаТип ГРНИПДатаИспрField;
	}

}
