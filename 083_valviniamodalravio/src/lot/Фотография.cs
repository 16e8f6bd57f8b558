using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.lot
{
	/// <summary>
	/// Пелдназначена для унификации работы с фотографиями среды оболочки и в публичном сервисе,
	/// который позволит начать работу с СПАУ как с самостоятельным-участником-торгов 
	/// </summary>
	[System.Serializable()]
	public class Фотография
	{
		/// <summary>
		/// имя файла с расширением
		/// </summary>
		public string filename { get; set; }


		/// <summary>
		/// тело в двоичном представлении - посредством Convert.FromBase64String
		/// </summary>
		public byte[] content { get; set; }
	}
}
