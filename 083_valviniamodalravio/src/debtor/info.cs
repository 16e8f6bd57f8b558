using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.debtor
{
	/// <summary>
	/// информация о должнике 
	/// </summary>
	[System.Serializable()]
	public class info : Должник
	{
		/// <summary>
		/// Номер телефона должника 
		/// </summary>
		public string номер_телефона;

		/// <summary>
		/// Номер мобильного телефона должника 
		/// </summary>
		public string номер_мобильного_телефона;

			
		/// <summary>
		/// Номер факса должника 
		/// </summary>
		public string номер_факса;
	
		
		/// <summary>
		/// электронная почта 
		/// </summary>
		public string email;
	
		
		/// <summary>
		/// Полный почтовый адрес должника 
		/// </summary>
		public string почтовый_адрес;


		/// <summary>
		/// Адрес регистрации 
		/// </summary>
		public string адрес_регистрации;


		/// <summary>
		/// дата рождения должника (в том случае если это физическое лицо) 
		/// </summary>
		public string дата_рождения;


		/// <summary>
		/// место рождения должника (в том случае если это физическое лицо) 
		/// </summary>
		public string место_рождения;

	}
}
