/*
 * Wraps the rpss plug-in module for a subclass. The constructor acquires the shared module,
 * prepares its database and attaches the binding. The protected methods forward requests to the
 * module through the IRpssClient interface, and Dispose releases the module and the binding. Each
 * call is logged on entry and on exit at debug level.
 */
using valvinia.mod;
using System;

namespace valvinia.mod.rpss
{
    public class Module : IDisposable
    {
        private static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(Module));
        /// <summary>
        /// Holds this wrapper's use of the module; disposing it lets Modules unload the domain once
        /// no other holder remains.
        /// </summary>
        private Modules.disposable _disposable;
        private IModule _module;
        private valvinia.mod.rpss.bind_ama.IМетоды _amaBind;
        private bool _isDisposed = false;
        protected DateTime GetNow()
        {
            return valvinia.bend.safe.DateTime.Now;
        }

        /// <summary>
        /// Serializes the Заказать_отправку calls made through this wrapper.
        /// </summary>
        private object _lock = new object();
        
        protected Module(string connection_string = null, valvinia.mod.rpss.bind_ama.IМетоды bind_ama_methods = null)
        {
            _log.Debug("Старт инициализации модуля RPSS");
            // Acquiring through Modules.disposable counts this wrapper as a user, so the module
            // stays loaded until Dispose is called.
            _disposable = new Modules.disposable("rpss");
            var m = _disposable.module;
            m.use_db(connection_string);
            m.актуализировать_схему_данных(null);
            _module = (IModule)m;
            _amaBind = bind_ama_methods;
            // The binding is set on the shared instance, which every holder of the rpss module
            // sees.
            _module.связь_с_LORDATEC = _amaBind;
            
            _log.Debug("Модуль RPSS инициализирован");
        }

        public void Dispose()
        {
            if(_isDisposed)
            {
                return;
            }

            // The module is released before the binding is disposed, and the _isDisposed flag
            // makes any second call return at once.
            _disposable?.Dispose();
            _disposable = null;
            _module = null;
            _amaBind?.Dispose();
            _amaBind = null;
            _isDisposed = true;
        }

        protected На_заказ Заказать_отправку(На_отправку задание, Данные_авторизации авторизация)
        {
            _log.Debug("Модуль RPSS: Начали выполнение метода Заказать_отправку(На_отправку задание, Данные_авторизации авторизация)");
            На_заказ result = null;
            lock (_lock)
            {
                // After Dispose, _module is null, so the null-conditional call returns null
                // instead of reaching the module. The same holds for the other request methods.
                result = ((IRpssClient)_module)?.Заказать_отправку(задание, авторизация);
            }
            _log.Debug("Модуль RPSS: Закончили выполнение метода Заказать_отправку(На_отправку задание, Данные_авторизации авторизация)");
            return result;
        }
        
        protected Об_отправке Проверить_отправку(string id_Letter_Message)
        {
            _log.Debug("Модуль RPSS: Начали выполнение метода Проверить_отправку(string id_Letter_Message)");
            var result = ((IRpssClient)_module)?.Проверить_отправку(id_Letter_Message);
            _log.Debug("Модуль RPSS: Закончили выполнение метода Проверить_отправку(string id_Letter_Message)");
            return result;
        }
        
        protected Код_доступа_письма Получить_код_доступа(string id_Letter_Message, Данные_авторизации авторизация)
        {
            _log.Debug("Модуль RPSS: Начали выполнение метода Получить_код_доступа(string id_Letter_Message, Данные_авторизации авторизация)");
            var result = ((IRpssClient)_module)?.Получить_код_доступа(id_Letter_Message, авторизация);
            _log.Debug("Модуль RPSS: Закончили выполнение метода Получить_код_доступа(string id_Letter_Message, Данные_авторизации авторизация)");
            return result;
        }
        
        protected Закрывающие_документы Получить_закрывающие_документы(string inn, DateTime startDate, DateTime endDate, Данные_авторизации авторизация)
        {
            _log.Debug("Модуль RPSS: Начали выполнение метода Получить_закрывающие_документы(string inn, DateTime date, Данные_авторизации авторизация)");
            var result = ((IRpssClient)_module)?.Получить_закрывающие_документы(inn, startDate, endDate, авторизация);
            _log.Debug("Модуль RPSS: Закончили выполнение метода Получить_закрывающие_документы(string inn, DateTime date, Данные_авторизации авторизация)");
            return result;
        }
    }
}
