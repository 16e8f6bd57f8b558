/*
 * Serializes RegionModel with Json.NET defaults, giving "code" and "name", which are empty when
 * region information is missing.
 */
using Newtonsoft.Json;

namespace Interop.Elrolor.Model
{
    public static class RegionModelExtension
    {
        public static string GetJson(this RegionModel model)
            => JsonConvert.SerializeObject(model);
    }
}
