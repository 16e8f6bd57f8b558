/*
 * Service part of the backend, giving service info, ping and login.
 */
using valvinia.bend;

namespace valvinia.rmyf.service
{
    public interface IBackend
    {
        info service_info();

        string service_ping();
        auth service_login();
    }
}
