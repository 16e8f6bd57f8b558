/*
 * Plain field holders that the efrsb Client fills from JSON replies or serializes into requests,
 * so field names must match the reply keys. PlainMessage and ProcedurePlainMessage hold message
 * replies. Запрос_сообщений_по_должнику forms the GetNewMessages2 request rows. The remaining
 * types mirror the procedures-for-manager, sro and managers replies.
 */
namespace Interop.Mimelio.efrsb
{
    //response for api/new-messages
    public class PlainMessage
    {
        public int Revision;
        /// <summary>
        /// For GetNewMessages2 this is overwritten with the text part that follows the JSON list.
        /// </summary>
        public string Body;
    }
    //response for api/new-messages2
    public class ProcedurePlainMessage : PlainMessage
    {
        /// <summary>
        /// Echoes the request id; Client groups GetNewMessages2 results by it.
        /// </summary>
        public string id;
    }

    //response for api/procedures-for-manager
    public class Должник
    {
        public string Наименование;
        public string ИНН;
        public string ОГРН;
        public string СНИЛС;
        public string Адрес;
    };
    public class Запрос_сообщений_по_должнику
    {
        public string id;
        public int revision_greater_than;
        public string ИНН;
        public string СНИЛС;
        public string ОГРН;
    }
    public class Сообщения_на_ефрсб
    {
        /// <summary>
        /// Nullable, so a missing date stays null instead of becoming a default DateTime.
        /// </summary>
        public System.Nullable<System.DateTime> Первое;
        public System.Nullable<System.DateTime> Последнее;
    };
    public class Процедура
    {
        public Должник Должник;
        public string[] Номера_судебных_дел;
        public Сообщения_на_ефрсб Сообщения_на_ефрсб;
        public string Тип_процедуры;
    }

    //response for api/sro
    public class СРО
    {
        public string Наименование;
        public string Сокращённое_наименование;
        public string Регистрационный_номер;
        public string Дата_регистрации;
        public string ИНН;
        public string ОГРН;
        public string Адрес;
    }

    //response for api/managers
    public class АУ
    {
        public string Фамилия;
        public string Имя;
        public string Отчество;
        public string Регистрационный_номер;
        public string ИНН;
        public СРО СРО;
    }
}
