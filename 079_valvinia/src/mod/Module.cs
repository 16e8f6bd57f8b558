/*
 * Base class for remotely hosted modules whose hooks (use_db, the event handlers, the update and
 * nightly actions) do nothing here apart from storing the connection string, so subclasses
 * override what they need. Register_host_sponsor attaches m_Sponsor to the lease of m_bind_host so
 * the host's lease is renewed, while Unregister_host_sponsor detaches it and clears m_bind_host.
 * Dispose runs the unregister step. Subclasses must set m_bind_host before registering. The Copy
 * helpers turn interface data into new concrete objects.
 */
using valvinia.bend.safe;
using log4net;
using log4net.Config;
using log4net.Util;
using log4net.Repository;
using log4net.Repository.Hierarchy;
using System;
using System.Collections.Generic;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;

namespace valvinia.mod {
  /// <summary>
  /// Класс определяет типы объектов, которыми будет пользоваться модуль для выполения функций
  /// Разбор итоговых документов
  /// Обработка новых документов, и формирование/отпрака ответных документов для ЕФРСБ
  /// Формирование обобщенного представления ситуации по банкротству
  /// </summary>
  public class Module : MarshalByRefObject, IModule, IDisposable {

    /// <summary>
    /// Runs once before the first use of Module: silences log4net's internal diagnostics and
    /// configures log4net from the application configuration.
    /// </summary>
    static Module() {
      LogLog.QuietMode = true;
      XmlConfigurator.Configure();
    }

    /// <summary>
    /// To make the MyClass remote object live longer. See Renewal and InitializeLifetimeService methods.
    /// </summary>
    public class Sponsor : MarshalByRefObject, ISponsor {
      /// <summary>
      /// Called by the lease manager when a lease this sponsor is registered on expires; returning
      /// InitialLeaseTime extends the lease by the span it started with.
      /// </summary>
      public TimeSpan Renewal(ILease lease) {
        Module.log_Debug("Renewal");
        System.Diagnostics.Debug.Assert(lease.CurrentState == LeaseState.Active);
        // prolong lifetime for the time span it was initiallized (default 5 minutes)
        return lease.InitialLeaseTime;
      }

      /// <summary>
      /// A null lease means the sponsor object itself never expires, so the host's lease can always
      /// call it back.
      /// </summary>
      public override object InitializeLifetimeService() {
        return null; // live forever
      }

    }

    /// <summary>
    /// The same sponsor instance must be passed to both Register and Unregister so that the lease
    /// can match it.
    /// </summary>
    ISponsor m_Sponsor = new Sponsor();
    protected MarshalByRefObject m_bind_host = null;
    /// <summary>
    /// Static, so it is shared by all modules in the app domain; log_Debug does nothing until a
    /// delegate is assigned.
    /// </summary>
    protected static Action<string> m_log_Debug = null;
    protected string m_connection_string;

    protected static void log_Debug(string msg) {
      if (m_log_Debug != null)
        m_log_Debug(msg);
    }

    /// <summary>
    /// Установить рабочую БД
    /// </summary>
    public virtual void use_db(string connection_string) {
      // Only stored here; overrides that call the base method keep it available.
      m_connection_string = connection_string;
    }    

    public virtual void on_Процедура(Корневое_событие произошло, IПроцедура с_процедурой) {
    }

    public virtual void on_АУ(Корневое_событие произошло, IАУ с_АУ) {
    }

    public virtual void актуализировать_процедуры(IEnumerable<IПроцедура> активные_процедуры) {
    }

    public virtual void актуализировать_схему_данных(string версия) {
    }

    public virtual void выполнить_еженочные_действия() {
    }

    public Module() {
      log_Debug("Module()");
    }


    /// <summary>
    /// The finalizer only logs; it does not unregister the sponsor, so Dispose is needed for that.
    /// </summary>
    ~Module() {
      log_Debug("~Module()");
    }

    public void Dispose() {
      log_Debug("Dispose()");
      Unregister_host_sponsor();
    }

    /// <summary>
    /// Для переопределения - делается, после того как зарегистрировались
    /// </summary>
    protected virtual void On_register_host_sponsor() {

    }

    /// <summary>
    /// Для переопределения - делается, после того как снялись с регистрации
    /// </summary>
    protected virtual void On_unregister_host_sponsor() {

    }

    protected void Register_host_sponsor() {
      var proxy = (m_bind_host == null) ? null : m_bind_host;
      // Without a bound host, nothing is registered and the hook is not called.
      if (proxy != null) {
        // The hook runs before the lease lookup, so it fires even when the proxy has no lease.
        On_register_host_sponsor();
        ILease lease = RemotingServices.GetLifetimeService(proxy) as ILease;
        if (lease != null) {
          log_Debug("регистрируемся как спонсор");
          lease.Register(m_Sponsor);
        }
      }
    }

    protected void Unregister_host_sponsor() {
      var proxy = (m_bind_host == null) ? null : m_bind_host;
      // After a successful unregister m_bind_host is null, so a repeated call does nothing.
      if (proxy != null) {
        ILease lease = RemotingServices.GetLifetimeService(proxy) as ILease;
        // The hook and the clearing of m_bind_host happen only when a lease is found; otherwise
        // m_bind_host stays set.
        if (lease != null) {
          lease.Unregister(m_Sponsor);
          log_Debug("снимаемся с регистрации как спонсор");
          On_unregister_host_sponsor();
          m_bind_host = null;
        }
      }
    }

    protected static АУ Copy(IАУ ау) {
      return new АУ {
        ama_id = ау.ama_id,
        ИНН = ау.ИНН,
        фамилия = ау.фамилия,
        имя = ау.имя,
        отчество = ау.отчество
      };
    }

    protected static Должник Copy(IДолжник должник) {
      return new Должник {
        ama_id = должник.ama_id,
        ИНН = должник.ИНН,
        ОГРН = должник.ОГРН,
        тип_лица = должник.тип_лица,
        фамилия = должник.фамилия,
        имя = должник.имя,
        отчество = должник.отчество,
        СНИЛС = должник.СНИЛС,
        полное_наименование = должник.полное_наименование,
        наименование = должник.наименование
      };
    }

    /// <summary>
    /// The nested АУ and должник are rebuilt through the other overloads, which read their fields
    /// directly, so a null АУ or должник throws here.
    /// </summary>
    protected static Процедура Copy(IПроцедура процедура) {
      return new Процедура {
        ama_id = процедура.ama_id,
        тип_процедуры = процедура.тип_процедуры,
        АУ = Copy(процедура.АУ),
        должник = Copy(процедура.должник)
      };
    }

  }

}
