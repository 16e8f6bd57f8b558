/*
 * API shape of the profile, which carries options as a name-value list instead of a dictionary.
 */
using System.Collections.Generic;
using System.Web;


namespace gartaro.valvinia.amap
{
	public class Option
	{
		public string name;
		public string ovalue;
	}

	public class Профиль_LORDATEC_из_api: старый_Профиль_LORDATEC
	{
		public List<Option> Опции;
	}

}
