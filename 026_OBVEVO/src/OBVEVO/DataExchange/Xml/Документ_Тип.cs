using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
	/// <summary>
	/// Информация о документе
	/// </summary>
	[Serializable]
	[XmlInclude(typeof(Документ_отправитель_Тип))]
	public class Документ_Тип
	{
		[XmlElement]
		public string Вид { get; set; }

		/// <summary>
		/// Сведения об отправителе документа
		/// </summary>
		[XmlElement("Отправитель")]
		public Документ_отправитель_Тип Sender { get; set; }

		[XmlElement]
		public string Содержание { get; set; }

		/// <summary>
		/// Идентификатор документа
		/// </summary>
		[XmlElement]
		public System.Guid Идентификатор { get; set; }

		/// <summary>
		/// The sender element is written only when it is set. Вид and Содержание have no such
		/// check, so they follow the serializer's default handling of null.
		/// </summary>
		public bool ShouldSerializeSender()
		{
			return Sender != null;
		}
	}
}
