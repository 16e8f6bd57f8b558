using valvinia.mod.soldebex.bind_gartaro;
using log4net;
using log4net.Config;
using System;
using System.Diagnostics.CodeAnalysis;
using valvinia.wbi.ajax;

namespace valvinia.mod.soldebex
{
/// <summary>
/// Plug-in entry point. It holds the link to the host and sends the page's ajax requests through a
/// dispatcher that is rebuilt whenever that link changes.
/// </summary>
public class Module : valvinia.mod.Module, IModule
{
    public string base_url = "http://publications.example/portal/";

    /******************************************************************
     * 
     *      P R I V A T E     S T U F F 
     * 
     ******************************************************************/
    private static ILog log;
    private IМетоды m_external_methods;
    private task.Execute Execute_ajax_action;

    /******************************************************************
     * 
     *      S T A T I C   C O N S T R U C T O R   
     * 
     ******************************************************************/
    static Module()
    {
        log = LogManager.GetLogger(typeof(Module));
        // Sends the base class's debug output to this module's log4net logger, so both write to
        // the same log.
        valvinia.mod.Module.m_log_Debug = delegate (string msg) { log.Debug(msg); };
        log.Debug("***************** static start");
    }

    /******************************************************************
     * 
     *      I N S T A N C E   C O N S T R U C T O R   
     * 
     ******************************************************************/
    public Module() { m_cтраница_в_браузере_для_процедуры = new Страница_в_браузере_для_процедуры(this); }

    /******************************************************************
     * 
     *      I N S T A N C E   F E A T U R E S   
     * 
     ******************************************************************/
    /// <summary>
    /// Связь с LORDATEC.
    /// </summary>
    public IМетоды связь_с_LORDATEC
    {
        get { return m_external_methods; }
        // The old lifetime sponsor is removed before the new host is stored, so it is never left
        // attached to a host this module no longer uses.
        set
        {
            log.Debug("установка связи с LORDATEC {");
            // Если устанавливался прежний bind -- от него был установлен
            // спонсор для наблюдения за жизнью -- теперь его нужно отменить.
            Unregister_host_sponsor();
            // Устанавливаем связь
            m_bind_host = value as MarshalByRefObject;
            m_external_methods = value;
            // Регистрируем спнсор для нового bind.
            Execute_ajax_action = m_external_methods == null ? null : ForScripting.Execute_ajax_action_for(new Backend(m_external_methods));
            // Runs after m_bind_host has been updated, so the sponsor is registered for the new
            // host.
            Register_host_sponsor();
            log.Debug("установка связи с LORDATEC }");
        }
    }


    /******************************************************************
     * 
     *      A P I    M E T H O D S   
     * 
     ******************************************************************/

    internal object для_процедуры_browser_external_ajax(string http_method, string url, object post_data)
    {
        parameters p = new parameters { http_method = http_method, url = url, post_data = post_data };
        // Every page request goes through the dispatcher built in the setter of связь_с_LORDATEC.
        return Execute_ajax_action(p);
    }

    internal string для_процедуры_для_процедуры_browser_window_URL(IПроцедура процедура) {
        // The manager's ИНН is inserted into the query string without escaping.
        return $"{base_url}ui.php?test-mode=true&manager={процедура.АУ.ИНН}&isamascreen=1";
    }

    /// <summary>
    /// Описание раздела в браузере для данной процедуры.
    /// </summary>
    public IСтраница_в_браузере_для_процедуры раздел_для_процедуры { 
        get { return m_cтраница_в_браузере_для_процедуры; }
    }
    /// <summary>
    /// Passed to the host by reference (MarshalByRefObject). Each call is forwarded to the owning
    /// Module, so it always uses that module's current host link.
    /// </summary>
    public class Страница_в_браузере_для_процедуры : MarshalByRefObject, IСтраница_в_браузере_для_процедуры, IМетоды_ajax_страницы
    {
        internal Module m_module;

        internal Страница_в_браузере_для_процедуры(Module module)
        {
            m_module = module;
        }

        public string browser_window_URL(IПроцедура процедура)
        {
            return m_module.для_процедуры_для_процедуры_browser_window_URL(процедура);
        }

        public object browser_external_ajax(string http_method, string url, object post_data)
        {
            return m_module.для_процедуры_browser_external_ajax(http_method, url, post_data);
        }
    }
    private Module.Страница_в_браузере_для_процедуры m_cтраница_в_браузере_для_процедуры;

    /// <summary>
    /// Методы для доступа разделу "массовые операции" в конторе АУ
    /// по отношению к одной из процедур, привязанной к модулю.
    /// </summary>
    public IМетоды_ajax_страницы вкладка_для_массовой_работы { 
        // Always null, so no mass-operations tab is offered.
        get { return null; }
    }
}

}
