namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Интерфейс данных объекта на конверте:
	///  адрес и индекс отделения связи и тип объекта
	/// </summary>
	public interface IAddressContact
	{
		/// <summary>
		/// адрес отделения связи
		/// </summary>
		string Address
		{
			get;
			set;
		}

		/// <summary>
		/// Индекс отделения связи
		/// </summary>
		string Index
		{
			get;
			set;
		}

		/// <summary>
		/// Тип объекта
		/// </summary>
		string Type
		{
			get;
			set;
		}
	}

	/// <summary>
	/// Данные объекта на конверте
	/// </summary>
	public class AddressContact:IAddressContact
	{
		#region Constructors
		/// <summary>
		/// The parameterless constructor leaves all three values null.
		/// </summary>
		public AddressContact()
		{
		}
		/// <summary>
		/// The argument order (type, address, index) differs from the order of the properties.
		/// </summary>
		public AddressContact(string type, string address, string index)
		{
			Address = address;
			Index = index;
			Type = type;
		}
		#endregion

		#region IAddressContact Members
		private string _address;
		/// <summary>
		/// адрес отделения связи
		/// </summary>
		public string Address
		{
			get { return _address; }
			set { _address = value; }
		}
		private string _index;
		/// <summary>
		/// Индекс отделения связи
		/// </summary>
		public string Index
		{
			get { return _index; }
			set { _index = value; }
		}
		private string _type;
		/// <summary>
		/// Тип объекта
		/// </summary>
		public string Type
		{
			get { return _type; }
			set { _type = value; }
		}
		#endregion
	}
}
