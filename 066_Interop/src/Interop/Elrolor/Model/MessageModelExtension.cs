/*
 * Serializes MessageModel with Json.NET defaults, giving only its "title" and "type" fields.
 */
using Newtonsoft.Json;

namespace Interop.Elrolor.Model
{
    public static class MessageModelExtension
    {
        public static string GetJson(this MessageModel model)
            => JsonConvert.SerializeObject(model);
    }
}
