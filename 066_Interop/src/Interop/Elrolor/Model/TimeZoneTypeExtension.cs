using System.ComponentModel;

namespace Interop.Elrolor.Model
{
    /// <summary>
    /// Расширения для типа перечисления EFRSBTimeZoneType.
    /// </summary>
    public static class TimeZoneTypeExtension
    {
        /// <summary>
        /// Получение строкового значения.
        /// </summary>
        /// <param name="val">Тип типа перечисления <see cref="EFRSBTimeZoneType">EFRSBTimeZoneType</see>.</param>
        /// <returns>Описание из DescriptionAttribute.</returns>
        public static string GetDescriptionString(this EFRSBTimeZoneType val)
        {
            // Reflects over the enum field by name, so a value that is not a declared member has
            // no field and GetField returns null.
            var attributes = (DescriptionAttribute[])val.GetType().GetField(val.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            // Members without a Description attribute give an empty string.
            return attributes.Length > 0 ? attributes[0].Description : string.Empty;
        }
    }
}
