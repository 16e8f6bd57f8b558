/*
 * Wraps the rsem plug-in module for a subclass. The constructor acquires the shared module,
 * updates its schema and attaches the binding. The protected methods forward requests to the
 * module through IEmailer, with debug logging around each call, and Dispose releases both the
 * module and the binding.
 */
using valvinia.mod;
using System;

namespace valvinia.mod.rsem
{
    public class Module : IDisposable
    {
        protected static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(Module));
        private Modules.disposable _disposable;
        private IModule _module;
        private valvinia.mod.bind_gartaro.IМетоды _amaBind;
        private bool _isDisposed = false;
        protected DateTime GetNow()
        {
            return valvinia.bend.safe.DateTime.Now;
        }
        
        protected Module(string connection_string = null, valvinia.mod.bind_gartaro.IМетоды bind_ama_methods = null)
        {
            _log.Debug("Старт инициализации модуля RSEM");
            _disposable = new Modules.disposable("rsem");
            var m = _disposable.module;
            m.use_db(connection_string);
            // The schema update runs on every construction, before the binding is attached.
            m.актуализировать_схему_данных(null);
            _module = (IModule)m;
            _amaBind = bind_ama_methods;
            _module.связь_с_LORDATEC = _amaBind;
            
            _log.Debug("Модуль RSEM инициализирован");
        }

        protected На_заказ Заказать_отправку(На_отправку задание)
        {
            _log.Debug("Модуль RSEM: Начали выполнение метода Заказать_отправку(На_отправку задание)");
            // Once Dispose has cleared _module, the call returns null instead of reaching the
            // module.
            var result = ((IEmailer)_module)?.Заказать_отправку(задание);
            _log.Debug("Модуль RSEM: Закончили выполнение метода Заказать_отправку(На_отправку задание)");
            return result;
        }
        
        protected Об_отправке Проверить_отправку(string id_Letter_Message)
        {
            _log.Debug("Модуль RSEM: Начали выполнение метода Проверить_отправку(string id_Letter_Message)");
            var result = ((IEmailer)_module)?.Проверить_отправку(id_Letter_Message);
            _log.Debug("Модуль RSEM: Закончили выполнение метода Проверить_отправку(string id_Letter_Message)");
            return result;
        }

        public void Dispose()
        {
            if(_isDisposed)
            {
                return;
            }

            // Releasing the disposable lowers the module's use count, and when the count reaches
            // zero Modules unloads the domain. The binding is disposed after that, and the flag
            // makes repeat calls do nothing.
            _disposable?.Dispose();
            _disposable = null;
            _module = null;
            _amaBind?.Dispose();
            _amaBind = null;
            _isDisposed = true;
        }
    }
}
