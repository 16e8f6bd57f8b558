/*
 * Stamps an item with the class code from код_класса_ефрсб and returns that same item; a shared
 * serializer and a unit suffix list sit alongside.
 */
using System.ComponentModel.Design;
using System.Xml.Serialization;
using System.ServiceModel;
using System.ServiceModel.Web;
using Npgsql;
using NpgsqlTypes;
using Microsoft.Office.Interop.Word;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {
        public static object подставить_класс_ефрсб(dynamic item, dynamic group_id = null)
        {
            // The item is changed in place, and group_id, which may be null, passes straight
            // through to the lookup.
            item.EfrsbClassNumber = код_класса_ефрсб(item, group_id);
            return item;
        }

        private static JavaScriptSerializer serializer = new JavaScriptSerializer();

        private static readonly string[] _endPrefixes = new string[] { "руб.", "шт.", "кв.м", "кг" };
    }
}
