/*
 * Module is the entry point the host uses for the IRpssClient operations. Each call builds a new
 * Client through prep_client, taking the service URL and proxy settings from the host interface
 * stored in связь_с_LORDATEC. Because of this, per-call state such as credentials is never shared
 * between calls. The static constructor configures log4net once, before any instance logs.
 */
using System;
using log4net;

namespace valvinia.mod.rpss
{
	public class Module : valvinia.mod.Module, IModule, IRpssClient
	{
		public Module()
		{
			log.Debug( "Module()" );
		}
		/// <summary>
		/// Runs once before the first instance, so log is set before the instance constructor's
		/// Debug call. QuietMode suppresses log4net's own diagnostic output, and
		/// XmlConfigurator.Configure loads the configuration from the application config.
		/// </summary>
		static Module()
		{
			log = LogManager.GetLogger( typeof( Module ) );
			log4net.Util.LogLog.QuietMode = true;
			log4net.Config.XmlConfigurator.Configure();

			m_log_Debug = (msg) => log.Debug( msg );
		}

		private static ILog log;

		private bind_ama.IМетоды m_external_methods;

		/// <summary>
		/// Связь с программой управления абонентами.
		/// </summary>
		public bind_ama.IМетоды связь_с_LORDATEC {
			get { return m_external_methods; }
			// Calls Unregister_host_sponsor on the previous host before swapping and
			// Register_host_sponsor on the new one after. m_bind_host is null when the value is
			// not a MarshalByRefObject.
			set
			{
				log.Debug( "установка связи с LORDATEC {" );
				Unregister_host_sponsor();
				m_bind_host = value as System.MarshalByRefObject;
				m_external_methods = value;
				Register_host_sponsor();
				log.Debug( "установка связи с LORDATEC }" );
			}
		}

		public На_заказ Заказать_отправку( На_отправку задание, Данные_авторизации авторизация )
		{
			return prep_client().Заказать_отправку( задание, авторизация );
		}
		public Об_отправке Проверить_отправку( string id_Letter_Message )
		{
			return prep_client().Проверить_отправку( id_Letter_Message );
		}
		public Код_доступа_письма Получить_код_доступа( string id_Letter_Message, Данные_авторизации авторизация )
		{
			return prep_client().Получить_код_доступа( id_Letter_Message, авторизация );
		}
		public Закрывающие_документы Получить_закрывающие_документы( string inn, DateTime from, DateTime to, Данные_авторизации авторизация )
		{
			return prep_client().Получить_закрывающие_документы( inn, from, to, авторизация );
		}

		/// <summary>
		/// If the host call fails, a warning is logged and url stays null, so Client falls back to
		/// its default base URL.
		/// </summary>
		private IRpssClient prep_client()
		{
			string url = null;
			if( m_external_methods != null )
			{
				try
				{
					url = m_external_methods.url_сервиса_rpss();
				}
				catch( Exception ex )
				{
					log.Warn( "url_сервиса_rpss(): " + ex.Message );
				}
			}

			var client = new Client( url );
			apply_proxy( client );
			return client;
		}

		/// <summary>
		/// The proxy is applied only when the host returns true and a non-empty host name. A
		/// failing host call is logged, and the client is left without a proxy.
		/// </summary>
		private void apply_proxy( Client client )
		{
			if( m_external_methods == null ) return;

			string proxy_host = null;
			int proxy_port = 0;
			string login = null;
			string pass = null;

			bool use;
			try
			{
				use = m_external_methods.использовать_параметры_прокси( ref proxy_host, ref proxy_port, ref login, ref pass );
			}
			catch( Exception ex )
			{
				log.Warn( "использовать_параметры_прокси(): " + ex.Message );
				return;
			}

			if( !use || string.IsNullOrEmpty( proxy_host ) ) return;

			client.proxy_host = proxy_host;
			client.proxy_port = proxy_port;
			client.proxy_login = login;
			client.proxy_password = pass;
		}
	}
}
