using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.lot
{
	/// <summary>
	/// контекст с момента формирования объекта как такового
	/// </summary>
	[System.Serializable()]
	public class Контекст
	{
		/// <summary>
		/// информация о текущей процедуре
		/// </summary>
		public Deserializable_Процедура процедура { get; set; }


		/// <summary>
		/// дата торгов
		/// </summary>
		public string дата_торгов { get; set; }

		
		/// <summary>
		/// идентификатор торгов на площадке
		/// </summary>
		public string id_Trading { get; set; }
		
		
		/// <summary>
		/// номер лота по счету - начиная с 1
		/// </summary>
		public int номер_лота { get; set; }


		/// <summary>
		/// идентификаторы объектов КМ, которые согласно порциальной классификации
		/// так или иначе сгруппированы в данный лот
		/// </summary>
		public string[] идентификаторы_объектов_КМ { get; set; }

	}
}
