/*
 * Gives a default test implementation of the method and document-generator interfaces. Settings
 * come from a replaceable delegate. Exceptions and generated documents are only written to the
 * log, and the other members return null, false or fixed placeholder strings. Because the class
 * derives from MarshalByRefObject, instances can be used by reference across application domains.
 * Every member is virtual, so a derived class can override single answers.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Security.AccessControl;
using System.Security.Principal;

using valvinia.mod;
using System.Windows.Forms;

namespace valvinia.mod.bind_gartaro {
    public class Базовые_методы_только_для_тестов: MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable {

        // Используется для подмены при тестировании
        public static Func<NameValueCollection> m_get_settings = () => ConfigurationManager.AppSettings;

        public Базовые_методы_только_для_тестов() { }

        /// <summary>
        /// Calls the delegate and converts its collection on every read, so a delegate reassigned
        /// later takes effect on the next access.
        /// </summary>
        public virtual Dictionary<string, string> AppSettings { get {
            return NameValueCollectionU.ToSerialize(m_get_settings());
        } }

        public virtual void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace) {
            log.Error("Зарегистрировать_Exception " + ClassName + @"
                Message:" + Message + @"
                StackTrace:" + StackTrace);
        }

        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Базовые_методы_только_для_тестов));
        public virtual string userDataFolder_для_WebView2() {
            return null;
        }

        /// <summary>
        /// Returns false without writing to the ref arguments, so they keep the values the caller
        /// passed in.
        /// </summary>
        public virtual bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password) {
            return false;
        }

        public virtual void Dispose() {
        }

        public virtual string номер_договора_на_LORDATEC() {
            return "unimplemented.bind_gartaro.contract";
        }

        public virtual string токен_короткоживущей_лицензии_на_LORDATEC() {
            return "unimplemented.bind_gartaro.token";
        }

        public virtual void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI = false) {
            // Reads процедура.должник.ИНН to build the log line, so a null процедура or должник
            // throws here.
            log.Debug($@"учесть_сгенерированный_документ должник.ИНН:{процедура.должник.ИНН}, открыть_UI:{открыть_UI},
                локальный_путь_к_файлу_в_файловом_хранилище_процедуры:{локальный_путь_к_файлу_в_файловом_хранилище_процедуры}");
        }
    }
}
