/*
 * Exposes the emailer as a plugin module and passes each call to a new Client. The static
 * constructor configures log4net once and routes the base module's debug output to it. While a
 * host link is set, LocalConfigurationManager reads its settings from the host's AppSettings.
 * Clearing or replacing the link restores the previous reader.
 */
using System;
using valvinia;
using valvinia.mod.rsem;

namespace valvinia.mod.garralix
{
	/// <summary>
	/// Плагин. 
	/// Вызывает методы GARRALIX
	/// </summary>
	public class Module : valvinia.mod.Module, rsem.IModule, IEmailer
	{
		private static log4net.ILog log;
		static Module()
		{
			log = log4net.LogManager.GetLogger(typeof(Module));
			// Suppresses log4net's own internal diagnostics.
			log4net.Util.LogLog.QuietMode = true;
			log4net.Config.XmlConfigurator.Configure();
			valvinia.mod.Module.m_log_Debug = (string msg) => log.Debug(msg);
		}

		public Module()
		{
			log.Debug("Module()");

			// A static hook, so it applies to all Client instances in the process and is re-set by
			// each new Module.
			valvinia.Client.get_settings = () => valvinia.LocalConfigurationManager.AppSettings;
		}

		private mod.bind_gartaro.IМетоды m_external_methods;
		public mod.bind_gartaro.IМетоды связь_с_LORDATEC
		{
			get
			{
				return m_external_methods;
			}
			set
			{
				log.Debug("установка связи с LORDATEC {");
				// Runs before the swap so the previous link's settings hook is undone first.
				// m_bind_host is null when value is not a MarshalByRefObject.
				Unregister_host_sponsor();
				m_bind_host = value as MarshalByRefObject;
				m_external_methods = value;

				Register_host_sponsor();
				
				log.Debug("установка связи с LORDATEC }");
			}
		}

		protected override void On_register_host_sponsor()
		{
			// Saves the current reader so On_unregister_host_sponsor can put it back. After this,
			// settings are fetched from the host and deserialized on each call.
			old_LocalConfigurationManager_get_settings = valvinia.LocalConfigurationManager.get_settings;
			valvinia.LocalConfigurationManager.get_settings = () => NameValueCollectionU.FromSerialized(m_external_methods.AppSettings);
		}

		private Func<System.Collections.Specialized.NameValueCollection> old_LocalConfigurationManager_get_settings;
		protected override void On_unregister_host_sponsor()
		{
			valvinia.LocalConfigurationManager.get_settings = old_LocalConfigurationManager_get_settings;
		}
		public На_заказ Заказать_отправку(На_отправку задание)
		{
			var impl_Client = prep_client();
			return impl_Client.Заказать_отправку(задание);
		}
		public Об_отправке Проверить_отправку(string id_Email_Message)
		{
			var impl_Client = prep_client();
			return impl_Client.Проверить_отправку(id_Email_Message);
		}


		private IEmailer prep_client()
		{
			// A new Client for each call, so no client state is shared between requests.
			return new Client();
		}

	}
}
