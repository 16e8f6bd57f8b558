/*
 * Carries meeting data into notification document generation. ModelForMeetingNotification bundles
 * the debtor, the manager, an untyped procedure, a meeting description and the chosen creditor
 * participants, with a template type selecting the document kind. The two ModelForGenerate classes
 * hold only request options, such as batch generation, signature and archive flags. All members
 * are public fields without JsonProperty attributes, so Json.NET would use the Cyrillic field
 * names themselves as keys. No logic runs here; values are filled and read elsewhere.
 */
using OBVEVO.Domain.CreditorMeetings.Delivery;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Manager.ManagerData;
using System.Collections.Generic;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class ModelMeetingForMeetingNotification
    {
        public string формаСобрания;
        public bool повторноеСобрание;
        /// <summary>
        /// Dates and times come in already formatted as strings, and nothing in these classes
        /// parses or checks them.
        /// </summary>
        public string датаСобрания;
        public string времяНачалаСобрания;
        public string датаРегистрации;
        public string времяНачалаРегистрации;
        public string времяОкончанияРегистрации;
        public string повесткаСобрания;
        public string адресОзнакомленияСДокументами;
        public string адресСобрания;

        public string датаОзнакомленияСДокументами;
        public string времяНачалаОзнакомленияСДокументами;
        public string времяОкончанияОзнакомленияСДокументами;

        public string датаОзнакомленияСРешениями;
        public string адресОзнакомленияСРешениями;
        public string времяНачалаОзнакомленияСРешениями;
        public string времяОкончанияОзнакомленияСРешениями;
        /// <summary>
        /// The question count is also a string, so it is shown exactly as it was supplied.
        /// </summary>
        public string количествоВопросовВПовестке;
        public string инициаторыФормулировка;
    }

    public class ModelMeetingParticipantForMeetingNotification
    {
        public string наименованиеКредитора;
        public string адресКредитора;
        public bool являетсяСудом;
        public bool имеетПравоГолоса;
        /// <summary>
        /// Starts as an empty DeliveryDetails, so a participant built in code already has a
        /// delivery block to fill.
        /// </summary>
        public DeliveryDetails данныеКонтактаДляПочтовогоОтправления = new DeliveryDetails();

        public string судьяИмя;
        public string номерИсходящего;
    }

    public class ModelForMeetingNotification
    {
        /// <summary>
        /// Тип шаблона для генерации: 1 - Объявление о собрании, 2 - Повестка собрания, 3 - Акт-уведомление
        /// </summary>
        public int типШаблона;
        public bool генерироватьПакетно;

        public DebtorFullInfo должник;
        public ManagerFullInfo управляющий;
        /// <summary>
        /// Typed as object, so any procedure shape is accepted and nothing here checks its
        /// contents.
        /// </summary>
        public object процедура;
        public ModelMeetingForMeetingNotification собрание;
        public List<ModelMeetingParticipantForMeetingNotification> выбранныеКредиторы;

        public bool наличиеПодписи;
        public string подписьАУ;
        public bool добавитьВДелопроизводство;
        public string mailOutMask; // заполняется РНМ-ом, и обратно возвращается 
    }

    public class ModelForGenerateNotification
    {
        public bool сохранятьВФХ;
        public bool генерироватьПакетно;
        public bool добавитьПодписьАУ;
        public bool добавитьВДелопроизводство;
        public List<ModelMeetingParticipantForMeetingNotification> выбранныеКредиторы;
    }

    public class ModelForGenerateNotificationInPDF
    {
        public string путьДоФХ;
        public bool добавитьПодписьАУ;
        public bool открытьПапкуПослеСохранения;
        public bool генерироватьПакетно;
        public bool добавитьВДелопроизводство;
        public bool сохранитьКакАрхив;

        /// <summary>
        /// The certificate is kept as a raw string.
        /// </summary>
        public string сертификат;
    }
}
