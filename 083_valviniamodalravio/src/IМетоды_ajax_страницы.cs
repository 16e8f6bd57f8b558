/*
 * Declares one method taking two strings and an object, returning an object.
 */
namespace valvinia.mod
{
    public interface IМетоды_ajax_страницы
    {
        object browser_external_ajax(string http_method, string url, object post_data);
    }
}
