using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.manager
{
	/// <summary>
	/// информация о арбитражном управляющем 
	/// </summary>
	[System.Serializable()]
	public class info : АУ
	{
		/// <summary>
		/// Страховой Номер Индивидуального Лицевого Счета (номер страхового свидетельства) 
		/// </summary> 
		public string СНИЛС;

		/// <summary>
		/// Номер телефона арбитражного управляющего 
		/// </summary>
		public string номер_телефона;

		/// <summary>
		/// Номер мобильного телефона арбитражного управляющего 
		/// </summary>
		public string номер_мобильного_телефона;


		/// <summary>
		/// Номер факса арбитражного управляющего 
		/// </summary>
		public string номер_факса;


		/// <summary>
		/// электронная почта 
		/// </summary>
		public string email;


		/// <summary>
		/// Приемное время с
		/// </summary>
		public string приемное_время_начало;


		/// <summary>
		/// Приемное время по
		/// </summary>
		public string приемное_время_окончание;


		/// <summary>
		/// Полный почтовый адрес арбитражного управляющего 
		/// </summary>
		public string почтовый_адрес;
	}
}
