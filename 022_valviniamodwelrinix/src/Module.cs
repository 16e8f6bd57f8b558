/*
 * Connects the module to the host. It supplies a remotable page object that builds a procedure's
 * browser URL and routes the page's ajax calls. Those calls go into a dispatcher built from
 * whatever binding was last assigned to связь_с_LORDATEC. The page is created once in the
 * constructor. Setting the binding replaces the dispatcher, and until a non-null binding is set
 * there is no dispatcher to call. The static constructor sends the base class's debug messages
 * into log4net.
 */
using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Lifetime;

using log4net;

namespace valvinia.mod.welrinix {
	public class Module : valvinia.mod.Module, IModule {
		static ILog log;
		static Module() {
			log = LogManager.GetLogger(typeof(Module));
			// The base class's debug hook is assigned once per AppDomain, before the first
			// instance is created.
			valvinia.mod.Module.m_log_Debug = (msg)=>log.Debug(msg);
			log.Debug("***************** static start");
		}
		//
		ISponsor m_Sponsor = new Sponsor();
		public Module() {
			{
				var страница = new Страница_в_браузере_для_процедуры(this);
				// The page's remoting lease can be null. A sponsor is registered only when a lease
				// exists, so the lease consults m_Sponsor before the page expires.
				var time_or_null = RemotingServices.GetLifetimeService(страница) as ILease;
				if (time_or_null != null) {
					time_or_null.Register(m_Sponsor);
				}
				m_cтраница_в_браузере_для_процедуры = страница;
			}
		}

		bind_gartaro.IМетоды m_external_methods;
		valvinia.wbi.ajax.task.Execute Execute_ajax_action;
		public valvinia.mod.welrinix.bind_gartaro.IМетоды связь_с_LORDATEC {
			get => m_external_methods;
			set {
				log.Debug("установка связи с LORDATEC {");
				// Unregister_host_sponsor runs while m_bind_host still holds the previous binding,
				// and Register_host_sponsor runs after the new one is stored.
				Unregister_host_sponsor();
				   // A binding that is not a MarshalByRefObject leaves m_bind_host null.
				   m_bind_host = value as System.MarshalByRefObject;
				m_external_methods = value;
				// Assigning null clears the dispatcher. Any other value gets a fresh Backend and
				// dispatcher wrapped around it.
				Execute_ajax_action = (m_external_methods == null)? null : ForScripting.Execute_ajax_action_for(new Backend(m_external_methods));
				Register_host_sponsor();
				log.Debug("установка связи с LORDATEC }");
			}
		}

		internal object для_процедуры_browser_external_ajax(
			 string http_method
			,string url
			,object post_data
		) {
			var ajax_args = new valvinia.wbi.ajax.parameters {
				http_method	  = http_method
				,url		   = url
				,post_data	 = post_data
			};
			// This requires a non-null binding to have been set. Otherwise Execute_ajax_action is
			// null and invoking it throws NullReferenceException.
			return Execute_ajax_action(ajax_args);
		}

		internal string для_процедуры_для_процедуры_browser_window_URL(valvinia.mod.IПроцедура процедура) {
			return base_url
				+ "man-debtor-ui.php?manager=" + процедура.АУ.ИНН
				+ "&debtor[inn]="   + процедура.должник.ИНН
				+ "&debtor[snils]=" + процедура.должник.СНИЛС
				+ "&debtor[ogrn]="  + процедура.должник.ОГРН
				+ "&ptype=" + процедура.тип_процедуры.ToString()
				+ "&isamascreen=1"
			;
		}

		Страница_в_браузере_для_процедуры m_cтраница_в_браузере_для_процедуры;
		public valvinia.mod.IСтраница_в_браузере_для_процедуры
		раздел_для_процедуры => m_cтраница_в_браузере_для_процедуры;

		public valvinia.mod.IМетоды_ajax_страницы
		вкладка_для_массовой_работы => null;

		/// <summary>
		/// As a MarshalByRefObject, the page can be handed to the host across a remoting boundary
		/// as a proxy. Every call is delegated back to the owning Module.
		/// </summary>
		public class Страница_в_браузере_для_процедуры : MarshalByRefObject, valvinia.mod.IСтраница_в_браузере_для_процедуры, valvinia.mod.IМетоды_ajax_страницы {
			internal Module m_module;
			internal Страница_в_браузере_для_процедуры(Module module) {
				m_module = module;
			}
			public string browser_window_URL(valvinia.mod.IПроцедура процедура) {
				return m_module.для_процедуры_для_процедуры_browser_window_URL(процедура);
			}
			public object browser_external_ajax(
				 string http_method
				,string url
				,object post_data
			) {
				return m_module.для_процедуры_browser_external_ajax(
					 http_method
					,url
					,post_data
				);
			}
		}

		/// <summary>
		/// This is a public, mutable prefix for every procedure page URL, and the page file name is
		/// appended directly to it.
		/// </summary>
		public static string base_url = "http://portal.example/ui/";
	}
}
