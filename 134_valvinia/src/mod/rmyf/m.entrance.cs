/*
 * Loads the "rmyf" module, points it at the given database and updates its schema. It then opens a
 * connection, builds a method set from it with the caller's factory, attaches that set to the
 * module and runs the modal call.
 */
using System;
using log4net;
using valvinia.db;

namespace valvinia.mod.rmyf
{ 
    public class Module
    {
        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Module));
        public static void Открыть_форму_работы_с_банковскими_выписками_модально(
            string connection_string,
            Func<IConnection, bind_gartaro.IМетоды> bind_gartaro_methods)
        {
            log.Debug("Открыть_форму_работы_с_банковскими_выписками_модально {");
            using (var module = new valvinia.mod.Modules.disposable("rmyf"))
            {
                valvinia.mod.IModule loaded = module.module;

                loaded.use_db(connection_string);
                loaded.актуализировать_схему_данных(null);
                using (var con = valvinia.db.Connection.Create(connection_string))
                {
                    // The cast throws InvalidCastException unless the loaded module implements
                    // this namespace's IModule.
                    var rmyf = (IModule)loaded;
                    // The method set is disposed as soon as the modal call returns.
                    using (var methods = bind_gartaro_methods(con))
                    {
                        rmyf.связь_с_LORDATEC = methods;
                        rmyf.работать_модально_с_банковскими_выписками_через_сервис();   
                    }
                }
            }
            // Skipped if any step above throws.
            log.Debug("Открыть_форму_работы_с_банковскими_выписками_модально }");
        }
    }
}
