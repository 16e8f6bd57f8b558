using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace valvinia
{
	// класс вспомогательный, чтобы работать с Dictionary из над NameValueCollection
	[Serializable]
	public static class NameValueCollectionU
	{
		public static Dictionary<string, string> ToSerialize(this System.Collections.Specialized.NameValueCollection settings)
		{
			var res = new Dictionary<string, string>();
			foreach(string key in settings.Keys)
			{
				res.Add(key, settings.Get(key));
			}
			return res;
		}
		
		public static System.Collections.Specialized.NameValueCollection FromSerialized(Dictionary<string, string> settings)
		{
			var res = new System.Collections.Specialized.NameValueCollection();				
			foreach(string key in settings.Keys)
			{
				res.Add(key, settings[key]);
			}			
			return res;
		}
	}
	
	// эмуляция методов и свойств ConfigurationManager
	// надо это из-за того что внутри библиотеки хочется использовать настройки переданные в конфиг
	// файл главного приложения
	public static class LocalConfigurationManager
	{
		public static System.Collections.Specialized.NameValueCollection AppSettings { get { return get_settings(); } }
		
		public static Func<System.Collections.Specialized.NameValueCollection> get_settings = () => System.Configuration.ConfigurationManager.AppSettings;
	}
}
