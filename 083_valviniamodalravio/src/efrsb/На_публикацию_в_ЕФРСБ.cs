using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.efrsb
{
	/// <summary>
	/// Информация для публикаци в ЕФРСБ
	/// </summary>
	[System.Serializable()]
	public class На_публикацию_в_ЕФРСБ
	{
		/// <summary>
		/// информация об АУ
		/// </summary>
		public АУ АУ { get; set; }


		/// <summary>
		/// информация о должнике
		/// </summary>
		public Должник должник { get; set; }


		/// <summary>
		/// информация о сообщении
		/// </summary>
		public Сообщение сообщение { get; set; }
	}
}
