/*
 * Static entry points that each run one operation of the rosa module against a given database.
 * Each one acquires the shared module, points it at the connection string and updates its schema.
 * It then opens a connection, builds the binding from the supplied factory and attaches it before
 * calling the module.
 */
namespace valvinia.mod.obledor
{
    using System;
    using valvinia.db;
    using valvinia.mod;
    using log4net;

    /////////////////////////////////////////////////////////////////////////////////////////////
    //
    public class Module
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(Module));


        public static String Сформировать_заявку_на_открытие_спецсчетов(
            string connection_string, Func<IConnection, bind_gartaro.IМетоды> bind_ama_methods)
        {
            // The using blocks release in reverse order: first the binding, then the connection,
            // and last the module, whose domain is unloaded if no other caller holds it.
            using (valvinia.mod.Modules.disposable mod = new Modules.disposable("rosa"))
            {
                var m = mod.module;
                m.use_db(connection_string);
                // The schema is brought up to date before every call, not only when the module is
                // first loaded.
                m.актуализировать_схему_данных(null);

                using (IConnection c = Connection.Create(connection_string))
                {
                    var module = (IModule)m;
                    using (bind_gartaro.IМетоды bind = bind_ama_methods(c))
                    {
                        module.связь_с_LORDATEC = bind;
                        return module.Сформировать_заявку_на_открытие_спецсчетов();
                    }
                }
            }
        }


        public static void Прочитать_архив_и_отправить(
            string connection_string, string path, Func<IConnection, bind_gartaro.IМетоды> bind_ama_methods)
        {
            using (valvinia.mod.Modules.disposable mod = new Modules.disposable("rosa"))
            {
                var m = mod.module;
                m.use_db(connection_string);
                m.актуализировать_схему_данных(null);

                using (IConnection c = Connection.Create(connection_string))
                {
                    var module = (IModule)m;
                    using (bind_gartaro.IМетоды bind = bind_ama_methods(c))
                    {
                        module.связь_с_LORDATEC = bind;
                        module.Прочитать_архив_и_отправить(path);
                    }
                }
            }
        }
    }
}
