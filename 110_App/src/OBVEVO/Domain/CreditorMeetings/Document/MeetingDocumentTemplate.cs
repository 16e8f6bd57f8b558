using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Document
{
	/// <summary>
	/// Шаблон печатного документа собрания
	/// </summary>
	public class MeetingDocumentTemplate
	{
		/// <summary>
		/// ИД Активности
		/// </summary>
		[JsonProperty("actionId")]
		public Guid ActionId { get; set; }
		/// <summary>
		/// ИД документа
		/// </summary>
		[JsonProperty("documentId")]
		public Guid DocumentId { get; set; }

		/// <summary>
		/// Наименования документа
		/// </summary>
		[JsonProperty("documentName")]
		public string DocumentName { get; set; }
	}
}
