using Newtonsoft.Json;
using OBVEVO.Domain.FZ;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Содержит информацию о должнике и его окружении
	/// </summary>
	public class AboutWhoRequest
	{
		/// <summary>
		/// Есть должник, который обозначен текстом и печатается вручную
		/// </summary>
		public bool HasDebtor;
		
		/// <summary>
		/// Есть супруг/супруга
		/// </summary>
		public bool HasSpouse;
		
		/// <summary>
		/// Фактический брак
		/// </summary>
		public bool HasCurrentSpouse;
		
		/// <summary>
		/// Есть экс-супруг
		/// </summary>
		public bool HasExSpouse;
		
		/// <summary>
		/// Есть больше одного экс-супруга
		/// </summary>
		public bool HasMoreThenOneExSpouse;
		
		/// <summary>
		/// Экс-супругов у должника больше одного
		/// </summary>
		public bool HasManySpouses;

		/// <summary>
		/// Данные первого супруга
		/// </summary>
		public SpouseInfo FirstSpouse;

		/// <summary>
		/// Есть ребенок
		/// </summary>
		public bool HasChild;
		
		/// <summary>
		/// Детей больше 1ого?
		/// </summary>
		public bool MoreThenOneChild;
	}
}
