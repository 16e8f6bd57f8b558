using System;
using System.Globalization;

namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Модель для хранения данных по учредителям и дисквалифицированным лицам
    /// </summary>
    public class MimelioControlPersonV2
    {
        /// <summary>
        /// Тип лица, закреплённый за контактом
        /// </summary>
        public ControlPersonContactTypes ContactType { get; set; }

        /// <summary>
        /// ИНН источника информации
        /// </summary>
        public string InformationSource { get; set; }

        /// <summary>
        /// ИНН учредителя/дисквалифицированного лица/самого источника информации
        /// Строка 12 символов 
        /// </summary>
        public string Inn { get; set; }

        /// <summary>
        /// ОГРН источника информации
        /// </summary>
        public string Ogrn { get; set; }

        /// <summary>
        /// Фамилия
        /// </summary>
        public string Lastname { get; set; }

        /// <summary>
        /// Имя
        /// </summary>
        public string Firstname { get; set; }

        /// <summary>
        /// Отчество
        /// </summary>
        public string Middlename { get; set; }

        /// <summary>
        /// Дата От (yyyy-MM-ddTHH:mm:ss)
        /// </summary>
        public string DateFromStr { get; set; }

        /// <summary>
        /// Дата До (yyyy-MM-ddTHH:mm:ss)
        /// </summary>
        public string DateToStr { get; set; }

        /// <summary>
        /// Дата Рождения (yyyy-MM-ddTHH:mm:ss)
        /// </summary>
        public string DateRosdStr { get; set; }

        /// <summary>
        /// Акции/доли учредителя
        /// Строка - 11%
        /// </summary>
        public string ItemsData { get; set; }

        /// <summary>
        /// Наименование источника информации
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Вид контроля
        /// </summary>
        public string WorkPosition { get; set; }

        /// <summary>
        /// Подробно
        /// </summary>
        public string WorkPositionChangeLog { get; set; }

        /// <summary>
        /// Физическое лицо (нет ОГРН) и дата начала контроля, как их заполняет ControlPersonConverter
        /// </summary>
        public bool IsPhysical { get; set; }
        public DateTime StartControlDate { get; set; }

        /// <summary>
        /// Parses one of the Str date properties exactly as yyyy-MM-ddTHH:mm:ss in the invariant
        /// culture, for example "2020-05-01T13:45:00". Returns null for null or empty input, and
        /// for any other layout such as fractional seconds or a zone suffix, instead of throwing.
        /// Uses no instance state.
        /// </summary>
        public DateTime? GetDateTime(string dateStr)
        {
            if (String.IsNullOrEmpty(dateStr))
            {
                return null;
            }

            DateTime dateTime = DateTime.MinValue;
            IFormatProvider provider = CultureInfo.InvariantCulture;
            DateTimeStyles style = DateTimeStyles.None;
            const string format = "yyyy-MM-ddTHH:mm:ss";

            if(DateTime.TryParseExact(dateStr, format, provider, style, out dateTime))
            {
                return dateTime;
            }

            return null;
        }
    }
}
