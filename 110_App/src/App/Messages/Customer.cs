namespace App.Messages
{
	/// <summary>
	/// структура ФИО
	/// </summary>
	public  class Customer
	{
		/// <summary>
		/// Пол. 1 - женский, 2 - мужской
		/// </summary>
		private int customerId;

		/// <summary>
		/// ФИОФ
		/// </summary>
		private string name;

		/// <summary>
		/// ФИОИ
		/// </summary>
		private string email;

		/// <summary>
		/// ФИОО
		/// </summary>
		private string phone;
		#region Accessors

		/// <summary>
		/// CustomerId defaults to 0 and is not validated, so 0 may stand for an unset identifier.
		/// </summary>
		public int CustomerId
		{
			get { return this.customerId; }
			set { this.customerId = value; }
		}

		/// <summary>
		/// The string parts are stored as given; null and empty are both accepted.
		/// </summary>
		public string Name
		{
			get { return this.name; }
			set { this.name = value; }
		}

		public string Email
		{
			get { return this.email; }
			set { this.email = value; }
		}

		public string Phone
		{
			get { return this.phone; }
			set { this.phone = value; }
		}

		#endregion
	}
}
