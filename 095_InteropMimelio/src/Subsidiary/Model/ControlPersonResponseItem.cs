/*
 * Holds one control-person record with the property names kept exactly as the server spells its
 * fields. ToControlPerson copies it into the public MimelioControlPersonV2 model. The copy is
 * one-to-one: each raw field lands on a readable property and no value is converted or checked.
 * Date fields stay as strings, which MimelioControlPersonV2.GetDateTime can parse later.
 */
namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Данные о контролирующем лице в формате ответа сервера
    /// </summary>
    internal class ControlPersonResponseItem
    {
        /// <summary>
        /// Holds the numeric type from the server as ControlPersonContactTypes. A number outside
        /// the enum's members is still kept as is.
        /// </summary>
        public ControlPersonContactTypes type { get; set; }
        public string istochnik { get; set; }
        public string inn { get; set; }
        public string ogrn { get; set; }
        public string familiya { get; set; }
        public string imya { get; set; }
        public string otchestvo { get; set; }
        public string datefrom { get; set; }
        public string dateto { get; set; }
        public string daterosd { get; set; }
        public string imush { get; set; }
        public string name { get; set; }
        public string vidkontrolya { get; set; }
        public string podrobno { get; set; }

        /// <summary>
        /// Преобразует данные ответа сервера в модель контролирующего лица
        /// </summary>
        /// <param name="item">Данные ответа сервера</param>
        /// <returns>Модель контролирующего лица</returns>
        public static MimelioControlPersonV2 ToControlPerson(ControlPersonResponseItem item)
        {
            // IsPhysical and StartControlDate are not set here, so they stay false and
            // DateTime.MinValue. item must not be null.
            return new MimelioControlPersonV2
            {
                ContactType = item.type,
                InformationSource = item.istochnik,
                Inn = item.inn,
                Ogrn = item.ogrn,
                Lastname = item.familiya,
                Firstname = item.imya,
                Middlename = item.otchestvo,
                DateFromStr = item.datefrom,
                DateToStr = item.dateto,
                DateRosdStr = item.daterosd,
                ItemsData = item.imush,
                Name = item.name,
                WorkPosition = item.vidkontrolya,
                WorkPositionChangeLog = item.podrobno
            };
        }
    }
}
