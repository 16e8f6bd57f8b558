/*
 * Reports the service's pause settings and brilevan connection state, logs in for an access token
 * and pings the service, all through m_brilevan_client.
 */
using System;
using b = valvinia.bend;
using brilevan = valvinia.brilevan;

namespace valvinia.rmyf
{
    public partial class Backend
    {

        #region Предоставление информации сервиса
        public rmyf.service.info service_info()
        {
            var ret = new service.info
            {
                Пауза_секунд = new service.Пауза_секунд
                {
                    после_заказа = pause_after_order
                    ,
                    между_запросами_результата = pause_between_update
                    ,
                    до_пометки_заказа_безнадёжным = pause_to_bad_order
                }
                ,
                Максимальное_количество_дней_в_периоде = max_bextract_period_days
            };
            // Token and manager data are read from any client type. The URLs below need the
            // concrete brilevan.Client and a brilevan.auth.Client behind it.
            if (null != m_brilevan_client)
            {
                ret.access_token = m_brilevan_client.access_token;
                ret.access_token_time = m_brilevan_client.access_token_time;
                ret.ау = m_brilevan_client.ау;
            }
            if (m_brilevan_client as brilevan.Client is brilevan.Client client)
            {
                var auth_client=(brilevan.auth.Client)client.auth_client;
                ret.url=new service.url{auth=auth_client.base_url,api=client.base_url};
                ret.ау = m_brilevan_client.ау;
            }
            return ret;
        }


        public rmyf.service.auth service_login()
        {
            // Needs the concrete brilevan.Client; any other IClient makes this cast throw. The
            // token is requested for the client's current ау, with m_owner passed along.
            var brilevan_client = (brilevan.Client)m_brilevan_client;
            brilevan_client.access_token = brilevan_client.auth_client.Запросить_авторизацию(brilevan_client.ау, m_owner);
            // The time is kept as local text, with a one-digit hour before 10, for example
            // "dd.MM.yyyy 9:05:00".
            brilevan_client.access_token_time = b.safe.DateTime.Now.ToString("dd.MM.yyyy H:mm:ss");
            return new service.auth
            {
                access_token = brilevan_client.access_token
                ,
                access_token_time = brilevan_client.access_token_time
            };
        }

        public string service_ping()
        {
            try
            {
                return m_brilevan_client.ping();
            }
            catch (brilevan.Client.AuthorizationWasNotCompletedException ex)
            {
                // An unfinished authorization comes back as the ping text rather than as an
                // exception. Other exceptions propagate.
                return ex.Message;
            }
        }

        #endregion
    }
}
