using OBVEVO.Common;
using System;
using System.Collections.Generic;
using log4net;
using valvinia.mod.rsem.bind_ama;

namespace valvinia.mod.rsem.bind_ama
{
    /// <summary>
    /// Binds the RSEM mailing module to the application: the contract number and short-lived
    /// license token come from the bridge, proxy settings from Settings.Instance, and app settings
    /// from the configuration snapshot taken in the constructor. Reported exceptions are forwarded
    /// to the bridge and logged as RSEMException, which carries the reported message and stack
    /// trace instead of its own.
    /// </summary>
    public class Методы : valvinia.mod.rsem.bind_ama.Tested_over_ama_db
    {
        private readonly Dictionary<string, string> _appSettings;
        private readonly IModuleRsemBridge _bridge;
        private ILog _log = LogManager.GetLogger(typeof(valvinia.mod.rsem.bind_ama.Методы));

        public Методы(IModuleRsemBridge bridge)
        {
            // App settings are converted once at construction, so later configuration changes are
            // not seen by this instance.
            _appSettings = NameValueCollectionU.ToSerialize(gartaro.ConfigurationManager.AppSettings);
            _bridge = bridge;
        }

        /// <summary>
        /// Never returns null; an empty dictionary stands in when the conversion gave null.
        /// </summary>
        public override Dictionary<string, string> AppSettings => _appSettings ?? new Dictionary<string, string>();

        public override string номер_договора_на_LORDATEC()
        {
            // Returns null when there is no bridge, whereas the token call below has no null check
            // and throws in that case.
            return _bridge?.GetContractNumber();
        }

        public override string токен_короткоживущей_лицензии_на_LORDATEC()
        {
            return _bridge.GetToken();
        }

        public override bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password)
        {
            // Same proxy handling as the RPSS binding: false with the ref parameters unchanged
            // when the proxy is off.
            if (!Settings.Instance.AUseProxy)
                return false;

            proxy_host = Settings.Instance.AProxyServer;
            proxy_port = Settings.Instance.AProxyPort;
            proxy_login = Settings.Instance.AProxyLogin;
            proxy_password = Settings.Instance.AProxyPassword;
            return true;
        }


        public override void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace)
        {
            _bridge?.SendExceptionInfo(ClassName, Message, StackTrace);
            // The exception is wrapped so the log shows the reported message and stack trace
            // rather than those of a locally created exception.
            _log.Error("Возникла внутренняя ошибка в модуле RSEM", new RSEMException(ClassName, Message, StackTrace));
        }

        public override void учесть_сгенерированный_документ(IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI = false)
        {
            return;
        }

        private class RSEMException : Exception
        {
            private readonly string _className;
            private readonly string _message;
            private readonly string _stackTrace;

            public RSEMException(string className, string message, string stackTrace) : base(message)
            {
                _className = className;
                _message = message;
                _stackTrace = stackTrace;
            }

            public override string Message => _message;

            public override string StackTrace => _stackTrace;

            public override string ToString()
            {
                // Falls back to the base text only when no class name was reported.
                return _className ?? base.ToString();
            }
        }

    }
}
