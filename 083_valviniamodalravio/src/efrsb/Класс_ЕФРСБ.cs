using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.efrsb
{
	/// <summary>
	/// тип, применяемый при описании объекта классификации
	/// </summary>
	[System.Serializable()]
	public class Класс_ЕФРСБ
	{
		/// <summary>
		/// Идентификатор объекта классификации
		/// </summary>
		public string id { get; set; }


		/// <summary>
		/// Наименование объекта классификации
		/// </summary>
		public string text { get; set; }
	}
}
