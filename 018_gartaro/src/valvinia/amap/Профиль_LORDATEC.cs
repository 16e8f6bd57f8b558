/*
 * Data shapes of the LORDATEC profile: the EFRSB UI version and message fees for legal and natural
 * persons, a revision number, and app settings by name in the derived profile.
 */
using System.Collections.Generic;
using System.Web;


namespace gartaro.valvinia.amap
{
	public class Стоимость_подачи_сообщения
	{
		public decimal для_юр_лиц;
		public decimal для_физ_лиц;
	}

	public class ЕФРСБ
	{
		public int Версия_UI;
		public Стоимость_подачи_сообщения Стоимость_подачи_сообщения;
	}

	public class старый_Профиль_LORDATEC
	{
		public int Revision;
		public ЕФРСБ ЕФРСБ;
	}

	public class Профиль_LORDATEC: старый_Профиль_LORDATEC
	{
		public Dictionary<string, string> AppSettings;

	}

}
