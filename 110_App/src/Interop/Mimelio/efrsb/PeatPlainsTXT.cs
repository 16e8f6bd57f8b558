/*
 * Data shapes that EfrsbClient's JavaScriptSerializer fills or reads by public field name, so
 * renaming a field changes which JSON key it binds to.
 */
namespace Interop.Mimelio.efrsb
{
    public class PlainMessage
    {
        public int Revision;
        public string Body;
    }

    /// <summary>
    /// id is the key EfrsbClient groups messages by; Body is filled afterwards from a separate
    /// response segment, not from the JSON.
    /// </summary>
    public class ProcedurePlainMessage : PlainMessage
    {
        public string id;
    }

    public class Должник
    {
        public string Наименование,
            ИНН,
            ОГРН,
            СНИЛС,
            Адрес;
    }

    /// <summary>
    /// BuildRequest sends these fields as a positional array, not by name, and checks the lengths
    /// of INN, SNILS and OGRN.
    /// </summary>
    public class Запрос_сообщений_по_должнику
    {
        public string id;
        public int revision_greater_than;
        public string ИНН, СНИЛС, ОГРН;
    }

    public class Сообщения_на_ефрсб
    {
        /// <summary>
        /// Nullable, so a missing date stays null instead of becoming DateTime.MinValue.
        /// </summary>
        public System.DateTime? Первое, Последнее;
    }

    public class Процедура
    {
        public Должник Должник;
        public string[] Номера_судебных_дел;
        public Сообщения_на_ефрсб Сообщения_на_ефрсб;
        public string Тип_процедуры;
    }

    public class СРО
    {
        public string Наименование, Сокращённое_наименование, Регистрационный_номер, Дата_регистрации, ИНН, ОГРН, Адрес;
    }

    public class АУ
    {
        public string Фамилия, Имя, Отчество, Регистрационный_номер, ИНН;
        /// <summary>
        /// Holds a nested СРО object, so the reply nests that object's fields under this key.
        /// </summary>
        public СРО СРО;
    }
}
