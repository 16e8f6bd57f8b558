/*
 * Declares a disposable set of members that return a service URL, supply proxy settings and accept
 * exception details as strings.
 */
using System;
using valvinia.mod.rpss;

namespace valvinia.mod.rpss.bind_ama {

    public interface IМетоды : IDisposable {

        string url_сервиса_rpss();

        /// <summary>
        /// Because these are ref arguments, the caller must assign them before the call and reads
        /// any changes afterwards.
        /// </summary>
        bool использовать_параметры_прокси(
            ref string proxy_host,
            ref int proxy_port,
            ref string proxy_login,
            ref string proxy_password);

        void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace);

    }
}
