/*
 * Lifetime scaffold for a module object that can be called across application domains. The type
 * configures log4net once, keeps a connection string, and can keep a remote host object alive by
 * registering a Module.Sponsor on that object's lease. Dispose withdraws the registration. The
 * event and maintenance methods have empty bodies.
 */
using valvinia.bend.jqgrid;
using valvinia.db;
using valvinia.mod.rmyf.bind_gartaro;
using System;
using System.Collections.Generic;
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
using valvinia.wbi;

namespace valvinia.mod.rmyf
{
    class Bindable_module : MarshalByRefObject, IDisposable
    {
        //для обновления состояния объекта в удалённом домене используется метод InitializeLifetimeService
        private ISponsor m_Sponsor = new Module.Sponsor();
        /// <summary>
        /// The remote object whose lease is sponsored; while it is null, registering and
        /// unregistering do nothing.
        /// </summary>
        private MarshalByRefObject m_bind_host = null;

        /// <summary>
        /// Optional logging sink; while it is null, log_Debug drops every message.
        /// </summary>
        protected static Action<string> m_log_Debug = null;
        protected static void log_Debug(string msg) { if(null != m_log_Debug)m_log_Debug(msg); }
        /// <summary>
        /// Runs once before first use of the type. QuietMode silences log4net's internal
        /// diagnostics, and XmlConfigurator.Configure reads the application's configuration file.
        /// </summary>
        static Bindable_module()
        {
            //http://logging.apache.org/log4net/release/faq.html
            //http://logging.apache.org/log4net/release/manual/configuration.html
            //https://stackoverflow.com/questions/2572363/file-appender-writing-to-the-wrong-directory
            LogLog.QuietMode = true;
            XmlConfigurator.Configure();

            log_Debug("***************** static start");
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
        }

        public void выполнить_еженочные_действия()
        {
        }

        public Bindable_module()
        {
            log_Debug("Module()");
        }
        /// <summary>
        /// The finalizer only logs; sponsorship is withdrawn only through Dispose.
        /// </summary>
        ~Bindable_module()
        {
            log_Debug("~Module()");
        }

        public void Dispose()
        {
            log_Debug("Dispose()");
            Unregister_host_sponsor();
        }
        protected virtual void On_register_host_sponsor() { }
        protected virtual void On_unregister_host_sponsor() { }
        /// <summary>
        /// The derived hook runs before the lease lookup, so it runs even when the host has no
        /// lease.
        /// </summary>
        protected void Register_host_sponsor()
        {
            MarshalByRefObject obj = (m_bind_host == null) ? null : m_bind_host;
            if (obj != null)
            {
                On_register_host_sponsor();
                // регистрируемся как спонсор за внешний вызываемый объект
                ILease lease = RemotingServices.GetLifetimeService(obj) as ILease;
                if (lease != null)
                {
                    log_Debug("регистрируемся как спонсор");
                    lease.Register(m_Sponsor);
                }
            }
        }
        /// <summary>
        /// The host reference is cleared, and the derived hook is called, only after a lease was
        /// found and the sponsor unregistered.
        /// </summary>
        protected void Unregister_host_sponsor()
        {
            MarshalByRefObject obj = (m_bind_host == null) ? null : m_bind_host;
            if (obj != null)
            {
                ILease lease = RemotingServices.GetLifetimeService(obj) as ILease;
                if (lease != null)
                {
                    //снимаемся с регистрации как спонсор
                    lease.Unregister(m_Sponsor);
                    log_Debug("снимаемся с регистрации как спонсор");
                    On_unregister_host_sponsor();
                    m_bind_host = null;
                }
            }
        }
    }
}
