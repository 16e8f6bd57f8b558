using System;

// ReSharper disable once CheckNamespace
namespace App.Messages
{
	/// <summary>
	/// Предписание суда по банкротству
	/// </summary>
	public  class Invoice
	{
		/// <summary>
		/// Код результата обработки документа
		/// </summary>
		private uint? invoiceNumber;

		/// <summary>
		/// Результат обработки документа
		/// </summary>
		private string reference;

		/// <summary>
		/// Дата окончания срока действия
		/// </summary>
		private DateTime? issuedOn;
		#region Accessors

		/// <summary>
		/// InvoiceNumber is unsigned and nullable, so negative codes cannot be held, and null means
		/// no code is present.
		/// </summary>
		public uint? InvoiceNumber
		{
			get { return this.invoiceNumber; }
			set { this.invoiceNumber = value; }
		}

		public string Reference
		{
			get { return this.reference; }
			set { this.reference = value; }
		}

		/// <summary>
		/// IssuedOn stays null until set; nothing orders or validates it against other dates.
		/// </summary>
		public DateTime? IssuedOn
		{
			get { return this.issuedOn; }
			set { this.issuedOn = value; }
		}

		#endregion
	}
	
	/// <summary>
	/// Holds two free-text strings with no checks; either may be null or empty.
	/// </summary>
	public  class Contact
	{
		/// <summary>
		/// Пол представителя должника
		/// </summary>
		private string givenName;

		/// <summary>
		/// Управляющий
		/// </summary>
		private string familyName;
		#region Методы доступа

		/// <summary>
		/// Пол представителя должника
		/// </summary>
		public string GivenName
		{
			get { return givenName; }
			set { givenName = value; }
		}

		/// <summary>
		/// Управляющий
		/// </summary>
		public string FamilyName
		{
			get { return familyName; }
			set { familyName = value; }
		}

		#endregion
	}
}
