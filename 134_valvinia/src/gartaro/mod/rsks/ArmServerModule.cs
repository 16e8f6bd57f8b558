/*
 * Runs requests against the "rsks" module, each on a new database connection. InvokeRsksMethod
 * opens the connection and creates the module inside a disposable scope. It connects the module to
 * a Tested_over_gartaro_db built from that connection and the adapted callbacks, runs the given
 * function, then disposes both. KommersantHeaderProvider and FunctionMarker wrap the constructor's
 * delegates in the interfaces that object takes.
 */
using valvinia.db;
using valvinia.mod;
using System;
using System.Reflection;
using ts = valvinia.soldebex.test.bind;
using Npgsql;

namespace gartaro.mod.rsks
{
    public class Module
    {
        private readonly string _connectionString;
        private readonly Func<Guid, Guid, string> _kommersantMessageProvider;
        private readonly valvinia.mod.soldebex.bind_gartaro.IProcedureFilter _procedureFilter;
        private readonly Action<int> _functionMarkerFunc;
        private readonly valvinia.mod.soldebex.bind_gartaro.IDocumentGenerator _documentGenerator;
        /// <summary>
        /// No argument is checked here; a null delegate only fails when its wrapper is called.
        /// </summary>
        public Module(
            string connectionString,
            Func<Guid, Guid, string> kommersantMessageProvider,
            valvinia.mod.soldebex.bind_gartaro.IProcedureFilter procedureFilter,
            Action<int> functionMarkerFunc,
            valvinia.mod.soldebex.bind_gartaro.IDocumentGenerator documentGenerator)
        {
            _connectionString = connectionString;
            _kommersantMessageProvider = kommersantMessageProvider;
            _procedureFilter = procedureFilter;
            _functionMarkerFunc = functionMarkerFunc;
            _documentGenerator = documentGenerator;
        }

        private object InvokeRsksMethod(string connection_string, Func<valvinia.mod.soldebex.IModule, Object> rsksFunction)
        {
            // The connection always comes from the constructor's string. The nested using blocks
            // dispose the module scope before the connection.
            using (IConnection x = Connection.Create(_connectionString))
            {
                using(var s = new valvinia.mod.Modules.disposable("rsks")) {
                    var tAMA = new ts.Tested_over_gartaro_db(x, new KommersantHeaderProvider(_kommersantMessageProvider), _procedureFilter, new FunctionMarker(_functionMarkerFunc), _documentGenerator);
                    var module = ((valvinia.mod.soldebex.IModule)(object)s.module);
                    // The module reaches the database through this link, so it must be set before
                    // rsksFunction runs.
                    module.связь_с_LORDATEC = (valvinia.mod.soldebex.bind_gartaro.IМетоды)tAMA;
                    // The result is produced inside both using blocks, and the connection and
                    // module are disposed as soon as the method returns.
                    return rsksFunction(module);
                }
            }
        }

        public object browser_external_ajax(string http_method, string url, object post_data)
        {
            return this.InvokeRsksMethod(_connectionString, module =>
            {
                // The cast throws InvalidCastException if the section does not implement the ajax
                // interface.
                return ((valvinia.mod.IМетоды_ajax_страницы)module.раздел_для_процедуры).browser_external_ajax(http_method, url, post_data);
            });
        }

        public string browser_window_URL(valvinia.mod.IПроцедура процедура)
        {
            return (string)this.InvokeRsksMethod(_connectionString, module =>
            {
                // The result comes back as object and is cast back to string in the caller.
                return module.раздел_для_процедуры.browser_window_URL(процедура);
            });
        }
    }

    /// <summary>
    /// Adapts a delegate to the header-provider interface and passes both ids to it unchanged.
    /// </summary>
    class KommersantHeaderProvider : valvinia.mod.soldebex.bind_gartaro.IKommersantHeaderProvider
    {
        private readonly Func<Guid, Guid, string> _kommersantMessageProvider;
        public KommersantHeaderProvider(Func<Guid, Guid, string> kommersantMessageProvider)
        {
            _kommersantMessageProvider = kommersantMessageProvider;
        }

        public string GetHeader(Guid procedure_id, Guid procedure_type_id)
        {
            return _kommersantMessageProvider(procedure_id, procedure_type_id);
        }
    }

    /// <summary>
    /// Turns mark types into integer codes for the callback supplied to Module.
    /// </summary>
    class FunctionMarker : valvinia.mod.soldebex.bind_gartaro.IFunctionMarker
    {
        private readonly Action<int> _functionMarkerFunc;
        public FunctionMarker(Action<int> functionMarkerFunc)
        {
            _functionMarkerFunc = functionMarkerFunc;
        }
        #region IFunctionMarker Members

        /// <summary>
        /// CommitInPau records 454 and Sign records 455; any other mark type records nothing.
        /// </summary>
        public void Mark(valvinia.mod.soldebex.bind_gartaro.MarkType markType)
        {
            // The checks are separate ifs, but a single value matches at most one of them, so each
            // call invokes the callback once or not at all.
            if(markType == valvinia.mod.soldebex.bind_gartaro.MarkType.CommitInPau)  {
                _functionMarkerFunc(454);
            }

            if (markType == valvinia.mod.soldebex.bind_gartaro.MarkType.Sign)
            {
                _functionMarkerFunc(455);
            }
        }

        #endregion
    }
}
