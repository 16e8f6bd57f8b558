/*
 * Holds four address parts and joins Unit, City and PostCode into one string, putting the value of
 * StringTable.d() between them; Street is not part of the joined text.
 */
using System.Text;
using App.Resources;

namespace App.Messages
{
	/// <summary>
	/// Класс ФИО
	/// </summary>
	public  class Address2
	{
		/// <summary>
		/// фамилия
		/// </summary>
		private string street;

		/// <summary>
		/// имя
		/// </summary>
		private string unit;

		/// <summary>
		/// отчество
		/// </summary>
		private string city;

		/// <summary>
		/// пол
		/// </summary>
		private string postCode;
		#region Accessors

		public string Street
		{
			get { return this.street; }
			set { this.street = value; }
		}

		public string Unit
		{
			get { return this.unit; }
			set { this.unit = value; }
		}

		public string City
		{
			get { return this.city; }
			set { this.city = value; }
		}

		public string PostCode
		{
			get { return this.postCode; }
			set { this.postCode = value; }
		}

		#endregion

		/// <summary>
		/// Получение строкового представления
		/// </summary>
		public string FullAddress
		{
			get
			{
				StringBuilder builder = new StringBuilder();
				builder.Append(this.Unit);
				// Tests the whole builder, so an empty Unit adds no leading separator.
				if (builder.Length > 0)
				{
					builder.Append(StringTable.d());
				}
				builder.Append(this.City);
				// Checks everything appended so far, so with Unit "A", an empty City and PostCode
				// "B", the result is A, separator, separator, B.
				if (builder.Length > 0)
				{
					builder.Append(StringTable.d());
				}
				builder.Append(this.PostCode);
				return builder.ToString();
			}
		}
	}
}
