namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Тип лица, закреплённый за контактом
    /// </summary>
    public enum ControlPersonContactTypes
    {
        /// <summary>
        /// Тип контакта не определён
        /// </summary>
        NotDefined = 0,

        /// <summary>
        /// Учредитель
        /// </summary>
        Founder = 1,

        /// <summary>
        /// Дисквалифицированное лицо
        /// </summary>
        Disqualifier = 2,

        /// <summary>
        /// Руководящее лицо
        /// </summary>
        Manager = 3
    }
}
