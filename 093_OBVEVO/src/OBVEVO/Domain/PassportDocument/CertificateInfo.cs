namespace OBVEVO.Domain.PassportDocument
{
	using Newtonsoft.Json;
	using OBVEVO.Domain.Converters.JsonConverters;
	using System;

	/// <summary>
	/// Информация о свидетельстве
	/// </summary>
	public class CertificateInfo
	{
        /// <summary>
        /// Название
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; } = string.Empty;

		/// <summary>
		/// Вид свидетельства
		/// </summary>
		[JsonProperty("certificateType")]
		public CertificateType CertificateType { get; set; }

		/// <summary>
		/// Дата выдачи
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		[JsonProperty("date")]
		public DateTime? Date { get; set; }

		/// <summary>
		/// Серия
		/// </summary>
		[JsonProperty("serial")]
		public string Serial { get; set; } = string.Empty;

		/// <summary>
		/// Номер
		/// </summary>
		[JsonProperty("number")]
		public string Number { get; set; } = string.Empty;

		/// <summary>
		/// Кем выдано
		/// </summary>
		[JsonProperty("givenBy")]
		public string GivenBy { get; set; } = string.Empty;

		/// <summary>
		/// Путь к прикрепленной сканкопии
		/// </summary>
		[JsonProperty("docFilePath")]
		public string DocFilePath { get; set; }

		public CertificateInfo()
		{
		}

		/// <summary>
		/// Создать свидетельство указанного вида с именем по умолчанию
		/// </summary>
		/// <param name="docType"></param>
		public CertificateInfo(CertificateType docType)
		{
			// Always uses the feminine adoption wording because isMale is passed as false; callers
			// needing the masculine form must set Name themselves.
			Name = GetDefaultDocumentName(docType, false);
			this.CertificateType = docType;
		}

		/// <summary>
		/// Получить имя документа по умолчанию (отображается в протоколе)
		/// </summary>
		/// <param name="docType"></param>
		/// <param name="isMale"></param>
		/// <returns></returns>
		public static string GetDefaultDocumentName(CertificateType docType, bool isMale = false)
		{
			switch (docType)
			{
				case CertificateType.Birth:
					return "Свидетельство о рождении";
				case CertificateType.Adoption:
					if (!isMale)
						return "Свидетельство об удочерении";
					return "Свидетельство об усыновлении";
				case CertificateType.Marriage:
					return "Свидетельство о заключении брака";
				case CertificateType.Divorce:
					return "Свидетельство о расторжении брака";
				case CertificateType.DeathSpouse:
					return "Свидетельство о смерти супруга";
				case CertificateType.Legacy:
					return "Свидетельство о праве на наследство";

			}
			// Types not listed return null, not empty, so the constructor can leave Name null
			// despite its empty-string default.
			return null;
		}

        /// <summary>
        /// DocFilePath is not copied, so a clone has no attached scan; all copied fields are
        /// strings, dates or enums, so the clone shares nothing mutable.
        /// </summary>
        public CertificateInfo Clone()
        {
			return new CertificateInfo
			{
				Name = Name,
				CertificateType = this.CertificateType,
				Date = this.Date,
				Serial = this.Serial,
				Number = this.Number,
				GivenBy = this.GivenBy
			};
        }
    }
}
