/*
 * Supplies the RPSS module with its service address and proxy settings, both read from
 * Settings.Instance at call time.
 */
using valvinia.mod.rpss;
using OBVEVO.Common;

namespace valvinia.mod.rpss.bind_ama
{
    public class Методы : valvinia.mod.rpss.bind_ama.Tested_over_ama_db
    { 
        public override string url_сервиса_rpss()
        {
            return Settings.Instance.RpssLink;
        }
         
        public override void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace)
        {

        }
        
        public override bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password)
        {
            // When the proxy is off the ref parameters are left untouched and false is returned;
            // otherwise all four are overwritten and true is returned.
            if (!Settings.Instance.AUseProxy)
                return false;

            proxy_host = Settings.Instance.AProxyServer;
            proxy_port = Settings.Instance.AProxyPort;
            proxy_login = Settings.Instance.AProxyLogin;
            proxy_password = Settings.Instance.AProxyPassword;
            return true;
        }
    }
}
