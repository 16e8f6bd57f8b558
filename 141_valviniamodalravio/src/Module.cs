/*
 * Exposes the module to the host. The host sets the external method link, which rebuilds the ajax
 * executor, and browser-side ajax requests are then packed into parameters and run through that
 * executor. The module also builds the page URL for a procedure from the debtor and manager
 * identifiers.
 */
using System;
using valvinia.mod.alravio.manager;
using GartaroJson = System.Web.Script.Serialization.ScriptIgnoreAttribute;
using valvinia.wbi.ajax;
using Magic = System.Web.Script.Serialization.ScriptIgnoreAttribute;
using System.Web.Script.Serialization;
using valvinia.mod.alravio.procedure;
using valvinia.mod.alravio.debtor;
using valvinia.mod.alravio.debtor.КМ;
using valvinia.mod.alravio.debtor.КМ.select2;
using emod = valvinia.mod.alravio.efrsb;
using valvinia.mod.alravio.lot;
using Qualavik = valvinia.mod.alravio;


namespace valvinia.mod.alravio
{
    public class Module : valvinia.mod.Module,
        IModule,
        valvinia.mod.IСтраница_в_браузере_для_процедуры,
        valvinia.mod.IМетоды_ajax_страницы
    {
        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Module));
        /// <summary>
        /// Runs once before first use and routes the inherited m_log_Debug hook to this class's
        /// logger.
        /// </summary>
        static Module()
        {
            m_log_Debug = (msg) =>
            {
                log.Debug(msg);
            };
            log.Debug("***************** static start");
        }

        public valvinia.mod.alravio.bind_ama.IМетоды связь_с_LORDATEC
        {
            get { return m_external_methods; }
            set
            {
                log.Debug("установка связи с LORDATEC {");
                // Unregister_host_sponsor is called before the stored host changes and
                // Register_host_sponsor after it; a value that is not a MarshalByRefObject leaves
                // m_bind_host null.
                Unregister_host_sponsor();

                m_bind_host = value as MarshalByRefObject;
                m_external_methods = value;
                // Setting null clears the executor, and browser_external_ajax would then invoke a
                // null delegate, so the link must be set before any ajax request.
                Execute_ajax_action = m_external_methods == null ? null : ForScripting.Execute_ajax_action_for(new Backend(m_external_methods));

                Register_host_sponsor();

                log.Debug("установка связи с LORDATEC }");
            }
        }
        valvinia.mod.alravio.bind_ama.IМетоды m_external_methods;

        public object browser_external_ajax(string http_method, string url, object post_data)
        {
            var method_parameters = new valvinia.wbi.ajax.parameters
            {
                http_method = http_method,
                url = url,
                post_data = post_data
            };
            return Execute_ajax_action(method_parameters);
        }

        public string browser_window_URL(valvinia.mod.IПроцедура процедура)
        {
            string whole_URL;
            string debtor_ИНН = процедура.должник.ИНН;
            string debtor_ОГРН = процедура.должник.ОГРН;
            string debtor_СНИЛС = процедура.должник.СНИЛС;
            string AU_ИНН = процедура.АУ.ИНН;

            string url_to_show = $"http://retp.test/retp/ui.php?";
            // With debtor ИНН 123, ОГРН 456, СНИЛС 789 and manager ИНН 111, the query reads
            // debtor=123&deb[INN]=123&deb[OGRN]=456&deb[SNILS]=789&manager=111.
            whole_URL = url_to_show
                  + $"debtor={debtor_ИНН}&deb[INN]={debtor_ИНН}&deb[OGRN]={debtor_ОГРН}&deb[SNILS]={debtor_СНИЛС}&manager={AU_ИНН}";

            return whole_URL;
        }

        valvinia.wbi.ajax.task.Execute Execute_ajax_action;
    }
}
