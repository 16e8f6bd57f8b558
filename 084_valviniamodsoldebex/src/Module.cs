/*
 * Module connects the soldebex pages to the host. Setting связь_с_LORDATEC stores the external
 * methods, rebuilds the ajax dispatcher around a new Backend, and re-registers the host sponsor.
 * The nested page object, created in the constructor, takes the host's calls and forwards URL
 * building and ajax calls back to the module.
 */
namespace valvinia.mod.soldebex
{
  using log4net;
  using qualavik = valvinia.mod;
  using Action = System.Action;
  using IДополнительные_способы_выбора_сообщений = torlavan.Дополнительные_способы_выбора_сообщений;
  using IРегистратор_исключений = valvinia.wbi.ForScripting.IРегистратор_исключений;
  using IФабрика_запросов_HttpWebRequest = torlavan.IФабрика_запросов_HttpWebRequest;
  using LogManager = log4net.LogManager;
  using prot = torlavan.протоколы;
  using Type = System.Type;
  using seed = torlavan;
  using Encoding = System.Text.Encoding;
  using Encoding_UTF8 = System.Text.UTF8Encoding;

  using torlavan;
  using torlavan.exceptions;

  using seed2=torlavan;

  using models = torlavan.models;

  public class Module: qualavik.Module, qualavik.IModule
  {
    static private ILog log;

    /// <summary>
    /// Prefix for every per-procedure browser URL; it is public, so it can be changed after
    /// construction.
    /// </summary>
    public string base_url = "http://soldebex.test/soldebex/";

    private bind_ama.IМетоды m_external_methods;

    private wbi.ajax.task.Execute Execute_ajax_action;

    public Module()
    {
      m_cтраница_в_браузере_для_процедуры = new Страница_в_браузере_для_процедуры(this);
    }

    public bind_ama.IМетоды связь_с_LORDATEC
    {
      get => m_external_methods;
      set
      {
        // Unregister_host_sponsor runs before m_bind_host is replaced, and Register_host_sponsor
        // runs after the dispatcher is rebuilt. A value that is not a MarshalByRefObject leaves
        // m_bind_host null, and a null value leaves Execute_ajax_action null.
        log.Debug("установка связи с LORDATEC {");
        Unregister_host_sponsor();
        m_bind_host = value as System.MarshalByRefObject;
        m_external_methods = value;

        Execute_ajax_action = m_external_methods == null ? (wbi.ajax.task.Execute)null
        : ForScripting.Execute_ajax_action_for(
          new Backend(m_external_methods)
        );

        Register_host_sponsor();
        log.Debug("установка связи с LORDATEC }");
      }
    }

    internal object для_процедуры_browser_external_ajax(string http_method, string url, object post_data)
    {
      var ajax_parameters = new wbi.ajax.parameters {
        http_method = http_method
      , url = url
      , post_data = post_data
      };
      // Throws if связь_с_LORDATEC has not been set, because the action is still null.
      return Execute_ajax_action(ajax_parameters);
    }

    internal string для_процедуры_для_процедуры_browser_window_URL(qualavik.IПроцедура процедура)
    {
      // With the default base_url and a manager INN of 123, this gives base_url followed by
      // ui.php?test-mode=true&manager=123&isamascreen=1.
      return base_url + "ui.php?test-mode=true&manager=" + процедура.АУ.ИНН + "&isamascreen=1";
    }

    Страница_в_браузере_для_процедуры m_cтраница_в_браузере_для_процедуры;

    public qualavik.IСтраница_в_браузере_для_процедуры раздел_для_процедуры => m_cтраница_в_браузере_для_процедуры;

    public qualavik.IМетоды_ajax_страницы вкладка_для_массовой_работы => null;

    /// <summary>
    /// MarshalByRefObject lets the host call this object by reference across an application domain
    /// boundary; each call is delegated to the owning module.
    /// </summary>
    public class Страница_в_браузере_для_процедуры: System.MarshalByRefObject
    , qualavik.IСтраница_в_браузере_для_процедуры
    , qualavik.IМетоды_ajax_страницы
    {
      internal Module m_module;

      internal Страница_в_браузере_для_процедуры(Module module)
      {
        m_module = module;
      }

      public string browser_window_URL(qualavik.IПроцедура процедура)
      {
        return m_module.для_процедуры_для_процедуры_browser_window_URL(процедура);
      }

      public object browser_external_ajax(string http_method, string url, object post_data)
      {
        return m_module.для_процедуры_browser_external_ajax(http_method, url, post_data);
      }
    }

    /// <summary>
    /// Creates the logger before any instance exists, which the property setter's log.Debug calls
    /// rely on, and routes the base class m_log_Debug delegate to it.
    /// </summary>
    static Module()
    {
      log = LogManager.GetLogger(typeof(Module));
      qualavik.Module.m_log_Debug = delegate(string msg)
      {
        log.Debug(msg);
      };
      log.Debug("***************** static start");
    }
  }
}
