/*
 * Contract for obtaining an access token interactively, optionally over a parent window, and for
 * renewing a given token.
 */
using System.Runtime.Serialization.Json;
using System.Windows.Forms;
using System.Xml.Serialization;
using valvinia.mod;

namespace valvinia.brilevan.auth
{
    //аутентификация с сервера авторизации brilevan
    public interface IClient
    {
        string Запросить_авторизацию(АУ ау, IWin32Window owner = null);
        string Продлить_авторизацию(string токен_авторизации);
    }
}
