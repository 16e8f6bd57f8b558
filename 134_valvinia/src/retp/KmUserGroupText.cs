using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        /// <summary>Reads the json column of an inventory row (building data and the like).</summary>
        private static readonly JavaScriptSerializer sertializer = new JavaScriptSerializer();
    }
}
