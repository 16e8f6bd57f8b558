using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.efrsb
{
	/// <summary>
	/// описание лота объявления
	/// </summary>
	[System.Serializable()]
	public class Лот
	{
		/// <summary>
		/// Номер лота
		/// </summary>
		public string номер { get; set; }


		/// <summary>
		/// Описание лота
		/// </summary>
		public string описание { get; set; }

		
		/// <summary>
		/// Классификация лота согласно классификатору ЕФРСБ
		/// </summary>
		public Класс_ЕФРСБ[] классы_ефрсб { get; set; }


		/// <summary>
		/// Начальная цена продажи лота
		/// </summary>
		public string начальная_цена { get; set; }


		/// <summary>
		/// Шаг аукциона на повышение в %% или в денежном выражении
		/// </summary>
		public double шаг { get; set; }

		/// <summary>
		/// Единица измерения шага аукциона
		/// </summary>
		public string шаг_ед { get; set; }

		/// <summary>
		/// Размер задатка
		/// </summary>
		public double задаток { get; set; }

		/// <summary>
		/// Единица измерения задатка
		/// </summary>
		public string задаток_ед { get; set; }
	}
}
