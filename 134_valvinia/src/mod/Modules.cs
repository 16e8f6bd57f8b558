/*
 * Loads each named plug-in module into its own AppDomain and shares one instance per name among
 * all callers. Uses are counted, so the domain is unloaded when the last user releases it. The
 * static constructor registers the seed table and finds the module folder; Acquire and GetOrCreate
 * create or reuse an instance under the seed's lock; and Dispose undoes one Acquire. The broadcast
 * methods load, call and release every module in turn.
 */
namespace valvinia.mod
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Threading;
    using System.Windows.Forms;
    using log4net;


    public class Modules : IModules, IModule
    {
        private static ILog _log = log4net.LogManager.GetLogger(typeof(Modules));


        #region Singleton


        private static Modules m_Instance = null;

        
        public static Modules Instance
        {
            get
            {
                if (null == m_Instance)
                    m_Instance = new Modules();

                return m_Instance;
            }
        }

        #endregion


        /// <summary>
        /// Connection string set through use_db and passed to each module when it is created;
        /// modules created before it changes keep the string they were given.
        /// </summary>
        private string m_connection_string;


        /// <summary>
        /// Holds one Acquire for its whole lifetime: the constructor takes the module by name and
        /// Dispose gives it back. A using block therefore keeps the module's domain alive for
        /// exactly as long as the block runs.
        /// </summary>
        public class disposable
            : IDisposable
        {
            private IModule m_module;

            public IModule module {
                get { return m_module; }
            }


            public disposable(string name)
            {
                m_module = Modules.Instance.Acquire(name);
            }


            public void Dispose()
            {
                var module = m_module;
                m_module = null;

                Modules.Instance.Dispose(module);
            }
        }


        /// <summary>
        /// Per-module state. gate guards module, domain, useCount and unloading, and it is also the
        /// monitor that threads waiting in GetOrCreate sleep on.
        /// </summary>
        internal class seed
            : to_load
        {
            internal string class_name  = null;
            internal string path        = null;
            internal readonly object gate = new object();
            internal AppDomain domain   = null;
            internal IModule module     = null;
            internal int useCount       = 0;
            /// <summary>
            /// True while Dispose is unloading the domain outside the lock; GetOrCreate waits until
            /// it becomes false.
            /// </summary>
            internal bool unloading     = false;


            public seed()
            {
            }

            /// <summary>
            /// Derives the class name from the module name, for example "rsem" gives
            /// "valvinia.mod.rsem.Module".
            /// </summary>
            public seed(string aname)
            {
                name = aname;
                class_name = "valvinia.mod." + aname + ".Module";
            }
        }


        private static IDictionary<string, seed> m_byName =
            new Dictionary<string, seed>();


        /// <summary>
        /// The short name is the key that callers use, and it need not match the namespace in
        /// class_name; for example, retp loads the alravio class.
        /// </summary>
        private static seed[] m_Seeds = new seed[]
        {
            new seed{name = "rmyf", class_name = "valvinia.mod.rmyf.Module"},
            new seed{name = "retp", class_name = "valvinia.mod.alravio.Module"},
            new seed{name = "resk", class_name = "valvinia.mod.welrinix.Module"},
            new seed{name = "evrono", class_name = "valvinia.mod.evrono.Module"},
            new seed{name = "rsks", class_name = "valvinia.mod.soldebex.Module"},
            new seed{name = "rpss", class_name = "valvinia.mod.rpss.Module"},
            new seed{name = "rsem", class_name = "valvinia.mod.garralix.Module"},
            new seed{name = "rosa", class_name = "valvinia.mod.obledor.Module"}
        };


        /// <summary>
        /// Candidate module folders relative to the start-up folder, tried in this order; the first
        /// one that exists is used.
        /// </summary>
        private static string[] variants_local_path_to_modules =
        {
            @"modules\",                            // сейчас: из папки установки
            @"..\..\..\..\src\mod\root\modules\",   // архив от которого собирается LORDATEC или его производная
            @"..\..\..\root\modules\",              // тоже архив, но при отладке
            @"..\..\..\..\..\..\src\mod\root\modules\" // из папки установки на сервере разработки
        };


        public static void set_path(string path_to_modules)
        {
            path_to_modules = to_load.fix_last_slash(path_to_modules);

            foreach (var seed in m_Seeds)
            {
                string name = seed.name;
                seed.path = to_load.build_std_path(path_to_modules, name);
            }

            // modules.json is optional. When it is present, the assembly_name of each entry
            // replaces the one on the seed with the same name.
            var fname = path_to_modules + "modules.json";
            if (File.Exists(fname))
            {
                var items = to_load.load(fname);
                foreach (var item in items)
                {
                    m_byName[item.name].assembly_name = item.assembly_name;
                }
            }
        }


        static Modules()
        {
            foreach (var seed in m_Seeds)
            {
                m_byName.Add(seed.name, seed);
            }

            // Application.StartupPath is the folder of the executable, so the candidates are
            // resolved against it and not against the working directory. If no candidate exists,
            // set_path is never called and the seeds keep no path.
            string startupPath = Application.StartupPath;

            foreach(var path in variants_local_path_to_modules)
            {
                string path_to_modules = Path.Combine(startupPath, path);

                if (Directory.Exists(path_to_modules))
                {
                    set_path(path_to_modules);

                    break;
                }
            }
        }


        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public IModule SafeCreateOrGetModule(string name)
        {
            var seed = m_byName[name];
            lock(seed.gate)
            {
                var module = GetOrCreate(seed);
                seed.useCount++;
                return module;
            }
        }


        private IModule Acquire(string name)
        {
            var seed = m_byName[name];
            // The seed's gate is held during both creation and counting, so two callers never
            // create two instances of the same module.
            lock(seed.gate)
            {
                var module = GetOrCreate(seed);
                seed.useCount++;
                return module;
            }
        }


        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private IModule GetOrCreate(seed seed)
        {
            while(seed.unloading)
            {
                Monitor.Wait(seed.gate);
            }

            if(null != seed.module)
                return seed.module;

            // At most two attempts are made. The first AppDomainUnloadedException clears the cache
            // and retries; a second one, or any other exception, goes up to the caller.
            for (int attempt = 0; attempt < 2; attempt++)
            {
                try
                {
                    if (null == seed.domain)
                    {
                        // The domain is named after the module and rooted at the folder of its
                        // path, so its assembly and dependencies are resolved from there. The
                        // domain is kept for reuse if creating the instance then fails with
                        // another exception.
                        seed.domain = AppDomain.CreateDomain(
                            seed.name,
                            AppDomain.CurrentDomain.Evidence,
                            new AppDomainSetup() { ApplicationBase = Path.GetDirectoryName(seed.path) }
                        );
                    }

                    // The object is created inside that domain and unwrapped to a proxy here, and
                    // it is told which database to use before any other caller sees it.
                    seed.module = (IModule)seed.domain.CreateInstanceAndUnwrap(seed.assembly_name, seed.class_name);
                    seed.module.use_db(m_connection_string);

                    return seed.module;
                }
                catch (System.AppDomainUnloadedException) when (attempt == 0)
                {
                    // Домен был выгружен между проверкой и возвратом; сбрасываем кэш и пробуем
                    // создать заново. Без ограничения попыток это могло бы зациклиться, если
                    // кто-то непрерывно выгружает домены.
                    seed.module = null;
                    seed.domain = null;
                }
            }

            return seed.module;
        }


        /// <summary>
        /// Releases one use of a module. It finds the seed holding that exact instance and lowers
        /// the count; when the count reaches zero, it clears the instance and unloads the domain. A
        /// module not held by any seed is ignored.
        /// </summary>
        public void Dispose(IModule module)
        {
            if (module == null)
                return;

            seed seedToUnload = null;
            AppDomain domainToUnload = null;

            foreach (var seed in m_Seeds)
            {
                lock(seed.gate)
                {
                    if(!ReferenceEquals(module, seed.module))
                        continue;

                    if(seed.useCount > 0)
                        seed.useCount--;

                    // A module that is still in use, or already being unloaded, is left as it is;
                    // for example, a call with useCount 2 leaves 1 and returns.
                    if (seed.useCount > 0 || seed.unloading)
                        return;

                    seedToUnload = seed;
                    domainToUnload = seed.domain;
                    seed.module = null;

                    // unloading is set before the lock is released, so callers of GetOrCreate wait
                    // instead of reusing a domain that is about to be unloaded.
                    if(null != domainToUnload)
                        seed.unloading = true;
                }

                break;
            }

            if(seedToUnload == null || domainToUnload == null)
                return;

            bool domainReleased = true;
            Exception unloadError = null;

            try
            {
                // Unload can block, so it runs outside the lock; waiting threads sleep on the gate
                // until the finally block pulses.
                AppDomain.Unload(domainToUnload);
            }
            catch(AppDomainUnloadedException ex)
            {
                // Домен уже был выгружен другим потоком — считаем выгрузку успешной.
                unloadError = ex;
            }
            catch(CannotUnloadAppDomainException ex)
            {
                // Домен застрял (например, в потоке нативного вызова). Не трогаем ссылку
                // на него, чтобы следующие вызовы вернули тот же работающий домен, а не
                // создавали второй под тем же именем. Ошибку здесь только логируем —
                // выбрасывание из finally исказило бы результат успешного метода.
                domainReleased = false;
                unloadError = ex;
            }
            finally
            {
                lock(seedToUnload.gate)
                {
                    if(domainReleased && ReferenceEquals(seedToUnload.domain, domainToUnload))
                        seedToUnload.domain = null;

                    seedToUnload.unloading = false;
                    // PulseAll wakes every thread waiting in GetOrCreate; each one checks
                    // unloading again and then creates a fresh module.
                    Monitor.PulseAll(seedToUnload.gate);
                }
            }

            if(unloadError != null)
            {
                _log.Error("Произошла ошибка при выгрузке модуля " + seedToUnload.name + ".", unloadError);
            }
        }


        public IEnumerable<string> Names { get { return m_byName.Keys; } }


        public event Action<ModuleInvokeException> Ошибка_при_вызове_модуля;


        public void use_db(string connection_string)
        {
            m_connection_string = connection_string;
        }


        /// <summary>
        /// Errors from each module are caught and reported one module at a time, so one failing
        /// module does not stop the others from being notified.
        /// </summary>
        public void on_Процедура(Корневое_событие произошло, IПроцедура с_процедурой)
        {
            do_foreach(
                m =>
                {
                    try
                    {
                        m.on_Процедура(произошло, с_процедурой);
                    }
                    catch(Exception ex)
                    {
                        зарегистрировать_Exception(m, ex, "on_Процедура");
                    }
                }
            );
        }


        /// <summary>
        /// Exceptions are not caught here. The failing module is released, the exception then
        /// leaves do_foreach, and the later modules are skipped. The same holds for the three
        /// methods below.
        /// </summary>
        public void on_АУ(Корневое_событие произошло, IАУ с_АУ)
        {
            do_foreach(
                m =>
                {
                    m.on_АУ(произошло, с_АУ);
                }
            );
        }


        public void актуализировать_процедуры(IEnumerable<IПроцедура> активные_процедуры)
        {
            do_foreach(
                m => m.актуализировать_процедуры(активные_процедуры)
            );
        }


        public void актуализировать_схему_данных(string версия)
        {
            do_foreach(
                m => m.актуализировать_схему_данных(версия)
            );
        }


        public void выполнить_еженочные_действия()
        {
            do_foreach(
                m => m.выполнить_еженочные_действия()
            );
        }


        private void зарегистрировать_Exception(IModule модуль, Exception исключение, string название_метода)
        {
            // The module is matched by Equals against the live instance of each seed. This works
            // here because do_foreach releases the module only after the callback, so the seed
            // still holds it.
            var seed = m_byName.Values.FirstOrDefault(s => s.module != null && s.module.Equals(модуль));
            ModuleInvokeException ex = null;

            var className = "неизвестный_класс";
            var moduleName = "неизвестный_модуль";
            if (seed != null)
            {
                if (!string.IsNullOrEmpty(seed.class_name))
                {
                    className = seed.class_name;
                }

                if (!string.IsNullOrEmpty(seed.name))
                {
                    moduleName = seed.name;
                }

                var message = $"Ошибка при выполнении метода '{название_метода}' модуля '{moduleName}'.";
                ex = new ModuleInvokeException(className, moduleName, message, исключение);
                
                // The event fires only when the seed was found; the log entry below is written in
                // both cases, using the placeholder names when the seed was not found.
                Ошибка_при_вызове_модуля?.Invoke(ex);
            }

            _log.Error($"Ошибка при выполнении метода '{название_метода}' модуля '{moduleName}'.", исключение);
        }


        /// <summary>
        /// Loads each module by name, runs the action on it, and releases it in finally, so the use
        /// count drops even when the action throws. A module that fails to load is skipped and
        /// added to one summary log entry written at the end.
        /// </summary>
        private void do_foreach(Action<IModule> a)
        {
            var failed = new List<string>();

            foreach (var name in Names)
            {
                IModule module;

                try
                {
                    module = Acquire(name);
                }
                catch (Exception ex)
                {
                    failed.Add(name);
                    if (_log.IsDebugEnabled)
                    {
                        _log.Error($"Ошибка при загрузке модуля LORDATEC '{name}'.", ex);
                    }
                    continue;
                }

                try
                {
                    a.Invoke(module);
                }
                finally
                {
                    Dispose(module);
                }
            }

            if (failed.Any())
            {
                _log.Error("Не удалось загрузить модули LORDATEC по причине отсутствия файлов библиотек модуля (DLL) " +
                           "или из-за нехватки прав доступа к коду." + Environment.NewLine + 
                           "Список модулей которые не удалось загрузить: " + string.Join(", ", failed));
            }
        }
    }
}
