/*
 * Entry module, callable across application domains, that opens the bank statement window. A host
 * supplies its connection string through use_db and its callback object through связь_с_LORDATEC.
 * Setting that link reroutes configuration reads to the host's AppSettings and sponsors the host
 * object's remoting lease. работать_модально_с_банковскими_выписками_через_сервис then records a
 * statistics event, sets the TLS protocols, points the web root at the phtml folder, and builds a
 * Backend with statement and auth clients sharing the host's proxy. It shows the form modally. The
 * link must be set before that call, since both it and PrepareBackend dereference it.
 */
using valvinia.bend.jqgrid;
using valvinia.db;
using valvinia.mod.rmyf.bind_gartaro;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Lifetime;
using log4net;
using log4net.Appender;
using log4net.Config;
using log4net.Repository.Hierarchy;
using log4net.Util;
using valvinia.mod.rmyf;
using valvinia.rmyf;
using System.Reflection;
using System.IO;
using System.Net;
using valvinia.wbi;

namespace valvinia.mod.rmyf
{
    public class Module : MarshalByRefObject, valvinia.mod.rmyf.IModule, valvinia.mod.IModule
    {
        //для обновления состояния объекта в удалённом домене используется метод InitializeLifetimeService
        private ISponsor m_Sponsor = new Sponsor();

        /// <summary>
        /// Each renewal extends the lease by its initial lease time, so the sponsored object lives
        /// while this sponsor stays registered. The sponsor itself never expires, because
        /// InitializeLifetimeService returns null.
        /// </summary>
        public class Sponsor : MarshalByRefObject, ISponsor
        {
            public TimeSpan Renewal(ILease lease)
            {
                Module.log.Debug("Renewal");
                Debug.Assert(lease.CurrentState == LeaseState.Active);
                return lease.InitialLeaseTime;
            }
            //бездонный - объект будет жить все время существования спонсора
            public override object InitializeLifetimeService()
            {
                return null;  // never expire lease
            }
        }

        private static ILog log = LogManager.GetLogger(typeof(Module));
        /// <summary>
        /// Registers query builders under "mdb" and "pg", the same keys that
        /// rdbms_by_connection_string produces, once per application domain.
        /// </summary>
        static Module()
        {
            //http://logging.apache.org/log4net/release/faq.html
            //http://logging.apache.org/log4net/release/manual/configuration.html
            //https://stackoverflow.com/questions/2572363/file-appender-writing-to-the-wrong-directory
            LogLog.QuietMode = true;
            XmlConfigurator.Configure();

            log.Debug("***************** static start");
            Helper.Registrate_query_builder_for_rdbms("mdb", new valvinia.bend.jqgrid.mdb.Query_builder());
            Helper.Registrate_query_builder_for_rdbms("pg", new valvinia.bend.jqgrid.pg.Query_builder());
        }

        private string m_connection_string;
        public void use_db(string connection_string)
        {
            m_connection_string = connection_string;
        }

        public void on_Процедура(Корневое_событие произошло, valvinia.mod.IПроцедура с_процедурой)
        {
        }

        public void on_АУ(Корневое_событие произошло, IАУ с_АУ)
        {
        }

        public void актуализировать_процедуры(IEnumerable<valvinia.mod.IПроцедура> активные_процедуры)
        {
        }

        public void актуализировать_схему_данных (string версия)
        {
            Migration.актуализировать_схему_базы_данных(m_connection_string);
        }

        public void выполнить_еженочные_действия()
        {
        }

        /// <summary>
        /// Assigns the static settings source of the base Client, which affects every client in
        /// this application domain.
        /// </summary>
        public Module()
        {
            log.Debug("Module()");
            valvinia.Client.get_settings = () => valvinia.LocalConfigurationManager.AppSettings;
        }
        ~Module()
        {
            log.Debug("~Module()");
        }

        /// <summary>
        /// Withdraws the sponsorship and restores the settings source saved when the link was set.
        /// </summary>
        public void Dispose()
        {
            log.Debug("Dispose()");
            Unregister_sponsor_for_external_methods();
        }

        private bind_gartaro.IМетоды m_external_methods = null;
        public bind_gartaro.IМетоды связь_с_LORDATEC {
            get
            {
                return m_external_methods;
            }
            set {
                log.Debug("установка связи с LORDATEC {");
                // The host is queried for the WebView2 data folder first, so value must not be
                // null here.
                OAuthFormWebView.m_UserDataDir = value.userDataFolder_для_WebView2();
                log.Debug("Используем в качестве папки для данных WebView2 папку:" + OAuthFormWebView.m_UserDataDir);
                // The previous link is released first, restoring its saved settings source, so
                // replacing the link does not stack overrides.
                Unregister_sponsor_for_external_methods();
                m_external_methods = value;
                Register_sponsor_for_external_methods();
                log.Debug("установка связи с LORDATEC }");
            }
        }

        /// <summary>
        /// Settings source that was in effect before the host override, put back on unregister.
        /// </summary>
        private Func<NameValueCollection> old_LocalConfigurationManager_get_settings;
        private void Register_sponsor_for_external_methods()
        {
            // A value that is not a MarshalByRefObject is stored, but it gets neither the settings
            // reroute nor sponsorship.
            MarshalByRefObject obj = (m_external_methods == null) ? null : m_external_methods as MarshalByRefObject;
            if (obj != null)
            {
                //=====================проброс параметров из LORDATEC через интерфейс для потомков Client
                old_LocalConfigurationManager_get_settings = LocalConfigurationManager.get_settings;
                // Each read deserializes the host's AppSettings afresh, so host-side changes
                // appear on the next read.
                LocalConfigurationManager.get_settings = () => 
                    NameValueCollectionU.FromSerialized(m_external_methods.AppSettings);
                // регистрируемся как спонсор за внешний вызываемый объект
                ILease lease = RemotingServices.GetLifetimeService(obj) as ILease;
                if (lease != null)
                {
                    log.Debug("регистрируемся как спонсор");
                    lease.Register(m_Sponsor);
                }
            }
        }
        private void Unregister_sponsor_for_external_methods()
        {
            MarshalByRefObject obj = (m_external_methods == null) ? null : m_external_methods as MarshalByRefObject;
            if (obj != null)
            {
                // The settings source is restored and the link cleared only when a lease is found;
                // otherwise the link stays as it was.
                ILease lease = RemotingServices.GetLifetimeService(obj) as ILease;
                if (lease != null)
                {
                    log.Debug("снимаемся с регистрации как спонсор");
                    //снимаемся с регистрации как спонсор
                    lease.Unregister(m_Sponsor);
                    LocalConfigurationManager.get_settings = old_LocalConfigurationManager_get_settings;
                    m_external_methods = null;
                }
            }
        }

        public void работать_модально_с_банковскими_выписками_через_сервис()
        {
            log.Debug("работать_модально_с_банковскими_выписками_через_сервис {");
            связь_с_LORDATEC.зарегистрировать (Событие_для_статистического_учёта.Модальная_картотека_Банковская_выписка); //зарегистрировать событие загрузки
            // Must run before any client makes a request, since it sets the process-wide protocol
            // choice that HTTPS connections use.
            Prepare_ServicePointManager_SecurityProtocol();
            PrepareWebRootDirectory();
            IBackend ibend = PrepareBackend();

            using (BankExtractsForm frm = new BankExtractsForm())
            {
                frm.UseBackend(ibend);
                frm.ShowDialog();
            }
            log.Debug("работать_модально_с_банковскими_выписками_через_сервис }");
        }

        private static int? _ServicePointManager_SecurityProtocol = null;
        /// <summary>
        /// The protocol set is computed once per application domain and cached, and later calls
        /// only reapply it. By default it is TLS 1.0, 1.1 and 1.2 combined, 192+768+3072 = 4032. An
        /// integer in qualavik.ServicePointManager.SecurityProtocol replaces it, for example 3072
        /// for TLS 1.2 alone, and a non-integer value is ignored.
        /// </summary>
        public static void Prepare_ServicePointManager_SecurityProtocol()
        {
            if (!_ServicePointManager_SecurityProtocol.HasValue)
            {
                _ServicePointManager_SecurityProtocol = ((int)(SecurityProtocolType.Tls |
                     SecurityProtocolType.Tls11 |
                     SecurityProtocolType.Tls12));
                NameValueCollection settings = LocalConfigurationManager.AppSettings;
                const string key = "qualavik.ServicePointManager.SecurityProtocol";
                string value = settings[key];
                if (!string.IsNullOrEmpty(value))
                {
                    log.Debug("read LocalConfigurationManager.AppSettings[" + key + "]=" + value);
                    int i_value;
                    if (int.TryParse(value, out i_value))
                    {
                        log.Debug("LocalConfigurationManager.AppSettings[" + key + "]=" + value + " parsed as int");
                        _ServicePointManager_SecurityProtocol = i_value;
                    }
                }
            }
            ServicePointManager.SecurityProtocol = (SecurityProtocolType)_ServicePointManager_SecurityProtocol.Value;
            log.Debug(string.Format("using ServicePointManager.SecurityProtocol={0}", ServicePointManager.SecurityProtocol));
        }

        /// <summary>
        /// Each call builds a new backend and new clients. The statement client and its auth client
        /// receive the same proxy settings only when the host reports that a proxy is to be used.
        /// </summary>
        private IBackend PrepareBackend()
        {
            Backend bend = new Backend();
            bend.connection = Connection.Create(m_connection_string);
            bend.связь_с_LORDATEC = m_external_methods;
            brilevan.Client brilevan_client = new brilevan.Client();
            brilevan.auth.Client auth_client = new brilevan.auth.Client();
            brilevan_client.auth_client = auth_client;
            bend.m_brilevan_client = brilevan_client;

            // Statistics events raised by the statement client are forwarded through the backend's
            // host link.
            brilevan_client.регистрация = событие => bend.связь_с_LORDATEC.зарегистрировать(событие);
            string proxy_host = null;
            int proxy_port = 0;
            string proxy_login = null;
            string proxy_password = null;
            if (m_external_methods.использовать_параметры_прокси(ref proxy_host, ref proxy_port, ref proxy_login, ref proxy_password))
            {
                brilevan_client.proxy_host = auth_client.proxy_host = proxy_host;
                brilevan_client.proxy_port = auth_client.proxy_port = proxy_port;
                brilevan_client.proxy_login = auth_client.proxy_login = proxy_login;
                brilevan_client.proxy_password = auth_client.proxy_password = proxy_password;
            }
            return bend;
        }

        /// <summary>
        /// The web root becomes the phtml folder beside the executing assembly's file; an assembly
        /// at &lt;dir&gt;\mod.dll gives &lt;dir&gt;\phtml.
        /// </summary>
        private static void PrepareWebRootDirectory()
        {
            Assembly dll = Assembly.GetExecutingAssembly();
            string location = dll.Location;
            string dirpath = Path.GetDirectoryName(location);
            string root = Path.Combine(dirpath, "phtml");
            StaticHtmlControl.Web_root_directory_path = Path.Combine(root);
        }
    }
}
