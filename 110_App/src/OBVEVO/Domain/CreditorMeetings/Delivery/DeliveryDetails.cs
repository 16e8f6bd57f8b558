namespace OBVEVO.Domain.CreditorMeetings.Delivery
{
	/// <summary>
	/// Детали доставки
	/// </summary>
	public class DeliveryDetails
	{
		/// <summary>
		/// Имя файла
		/// </summary>
		public string FILE_NAME { get; set; }

		/// <summary>
		/// Адрес получателя
		/// </summary>
		public string ADDRESSLINE_TO { get; set; }

		/// <summary>
		/// Тип получателя
		/// </summary>
		public RecipientType RECIPIENT_TYPE { get; set; }

		/// <summary>
		/// Получатель
		/// </summary>
		public string RECIPIENT { get; set; }

		/// <summary>
		/// СНИЛС
		/// </summary>
		public string SNILS { get; set; }

		/// <summary>
		/// ИНН
		/// </summary>
		public string INN { get; set; }

		/// <summary>
		/// КПП
		/// </summary>
		public string KPP { get; set; }

		/// <summary>
		/// Номер регистрации письма
		/// </summary>
		public string LETTER_REG_NUMBER { get; set; }

		/// <summary>
		/// Заголовок письма
		/// </summary>
		public string LETTER_TITLE { get; set; }

		/// <summary>
		/// Категория
		/// </summary>
		public MailCategory MAILCATEGORY { get; set; }

		/// <summary>
		/// Обратный адрес
		/// </summary>
		public string ADDRESSLINE_RETURN { get; set; }

		/// <summary>
		/// С заказным трекингом
		/// </summary>
		public bool? WOMAILRANK { get; set; }

		/// <summary>
		/// Доп сведения
		/// </summary>
		public string ADDITIONAL_INFO { get; set; }

		/// <summary>
		/// Комментарий
		/// </summary>
		public string LETTER_COMMENT { get; set; }

		/// <summary>
		/// Тип оповещения
		/// </summary>
		public string NOTIFICATIONTYPE { get; set; }


		/// <summary>
		/// Комментарий
		/// </summary>
		public string SENDERCOMMENT { get; set; }

		/// <summary>
		/// По закону
		/// </summary>
		public bool NO_RETURN { get; set; } = false;

		/// <summary>
		/// Уид заявки в М4D
		/// </summary>
		public string M4D_REFERENCE { get; set; }

		/// <summary>
		/// Дополнительная информация М4D
		/// </summary>
		public string M4D_INFO { get; set; }
	}
}
