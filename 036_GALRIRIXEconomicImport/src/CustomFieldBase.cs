/*
 * Defines the custom-field side of import: a Type constant for custom-field output, an abstract
 * cell parser for such fields, and a plain name/value CustomField.
 */
using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Содержит типы возможного вывода ячейки.
	/// </summary>
	public class OutTypeBase
	{
		/// <summary>
		/// ICustomField
		/// </summary>
		public const string CustomField   = "CustomField";
	}

	/// <summary>
	/// Базовый для форматов, в которых есть пользовательские поля.
	/// </summary>
	public abstract class CustomFieldFormatBase : ICellParser
	{
		public string _name = "Пользовательское поле";

        public string Name
		{
            get { return _name; }
            set { _name = value; }
        }

		public string Type
		{
			get{return OutTypeBase.CustomField;}
		}

		/// <summary>
		/// Every CustomFieldFormatBase reports the same Id 'G', so two of them cannot share one
		/// TableParsers dictionary, whose AddGroupToHash throws on a repeated Id; ColumnFormatBase
		/// tells them apart by assigning names in order.
		/// </summary>
		public char Id
		{
			get{return 'G';}
		}

        public CustomFieldFormatBase()
        { }

        public CustomFieldFormatBase(string name)
        {
            _name = name;
        }

		public abstract void ParseToItem(string txt, IEconomicItem em);
	}

	/// <summary>
	/// Пользовательское поле документа.
	/// </summary>
	public class CustomField  : ICustomField
	{
		// пользовательское поле
		private string _name;
		public string Name
		{
			get{return _name;}
			set{_name = value;}
		}

		private string _value;
		public string Value
		{
			get{return _value;}
			set{_value = value;}
		}
    
		public CustomField(string Name, string Value)
		{
			this.Name     = Name;
			this.Value    = Value;
		}

		public CustomField(string Name)
			: this(Name, string.Empty)
		{ }

		/// <summary>
		/// Through the constructor chain this yields an empty name and an empty value.
		/// </summary>
		public CustomField()
			: this(string.Empty)
		{ }
	}
}
