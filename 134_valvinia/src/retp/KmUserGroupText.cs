using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        /// <summary>Reads the json column of an inventory row (building data and the like).</summary>
        private static readonly JavaScriptSerializer sertializer = new JavaScriptSerializer();

        /// <summary>
        /// A row of a group the user made has no fields the program knows: its name is its text.
        /// </summary>
        private static string получить_текст_пользовательской_группы(dynamic itemListRow)
        {
            return получить_текст_наименования(itemListRow);
        }
    }
}
