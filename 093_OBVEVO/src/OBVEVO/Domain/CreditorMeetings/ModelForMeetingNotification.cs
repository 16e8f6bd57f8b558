using OBVEVO.Domain.CreditorMeetings.Delivery;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Manager.ManagerData;
using System.Collections.Generic;

namespace OBVEVO.Domain.CreditorMeetings
{
    /// <summary>
    /// Meeting fields prepared as ready text for notice templates; dates arrive preformatted, and
    /// the template does no formatting of its own.
    /// </summary>
    public class ModelMeetingForMeetingNotification
    {
        /// <summary>
        /// Форма собрания
        /// </summary>
        public string формаСобрания;
        /// <summary>
        /// Повторное
        /// </summary>
        public bool повторноеСобрание;
        /// <summary>
        /// Дата и время собрания в формате: 3 сентября 2020г. в 11час.00мин.
        /// </summary>
        public string датаСобрания;

        /// <summary>
        /// Время начала собрания в формате ЧЧ:ММ
        /// </summary>
        public string времяНачалаСобрания;
        /// <summary>
        /// Начало и окончание регистрации в формате: 3 сентября 2020г. в 10час.00мин.
        /// При совпадении дат в формате: 3 сентября 2020г. с 10час.00мин до 11час.00мин.
        /// </summary>
        public string датаРегистрации;
        /// <summary>
        /// Время начала регистрации в формате ЧЧ:ММ
        /// </summary>
        public string времяНачалаРегистрации;
        /// <summary>
        /// Время окончания регистрации в формате ЧЧ:ММ
        /// </summary>
        public string времяОкончанияРегистрации;
        /// <summary>
        /// Повестка
        /// </summary>
        public string повесткаСобрания;
        /// <summary>
        /// Адрес ознакомления с документами
        /// </summary>
        public string адресОзнакомленияСДокументами;
        /// <summary>
        /// Адрес собрания
        /// </summary>
        public string адресСобрания;
        /// <summary>
        /// Дата ознакомления с документами в формате: 3 сентября 2020г. с 8час.00мин. до 18час.00мин.
        /// </summary>
        public string датаОзнакомленияСДокументами;
        /// <summary>
        /// Время начала ознакомления с документами в формате ЧЧ:ММ
        /// </summary>
        public string времяНачалаОзнакомленияСДокументами;
        /// <summary>
        /// Время окончания ознакомления с документами в формате ЧЧ:ММ
        /// </summary>
        public string времяОкончанияОзнакомленияСДокументами;
        /// <summary>
        /// Дата ознакомления с решениями
        /// </summary>
        public string датаОзнакомленияСРешениями;
        /// <summary>
        /// Адрес ознакомленияС результатами
        /// </summary>
        public string адресОзнакомленияСРешениями;
        /// <summary>
        /// Время начала ознакомления с результатами в формате ЧЧ:ММ
        /// </summary>
        public string времяНачалаОзнакомленияСРешениями;
        /// <summary>
        /// Время окончания ознакомления с результатами в формате ЧЧ:ММ
        /// </summary>
        public string времяОкончанияОзнакомленияСРешениями;
        /// <summary>
        /// Количество вопросов в порядке дня
        /// </summary>
        public string количествоВопросовВПовестке;
        /// Перечисление всех инициаторов собрания с указанием точных наименований и ИНН
        public string инициаторыФормулировка;
    }

    /// <summary>
    /// One addressee of a notice; delivery details start as an empty object so templates can read
    /// them without a null check.
    /// </summary>
    public class ModelMeetingParticipantForMeetingNotification
    {
        /// <summary>
        /// Наименование кредитора
        /// </summary>
        public string наименованиеКредитора;
        /// <summary>
        /// Адрес кредитора
        /// </summary>
        public string адресКредитора;
        /// <summary>
        /// Признак является представитель судом
        /// </summary>
        public bool являетсяСудом;
        /// <summary>
        /// Признак имеет право голоса
        /// </summary>
        public bool имеетПравоГолоса;
        /// <summary>
        /// Имя судьи
        /// </summary>
        public string судьяИмя;
        /// <summary>
        /// Номер исходящего
        /// </summary>
        public string номерИсходящего;
        /// <summary>
        /// "Данные контакта для почтового отправления" из карточки кредитора
        /// </summary>
        public DeliveryDetails данныеКонтактаДляПочтовогоОтправления = new DeliveryDetails();
    }

    /// <summary>
    /// Full input for the notice template: debtor, manager, procedure, meeting and the chosen
    /// creditors.
    /// </summary>
    public class ModelForMeetingNotification
    {
        /// <summary>
        /// Template kind as a bare number; the valid values are not defined in this type.
        /// </summary>
        public int типШаблона;
        /// <summary>
        /// When set, notices for all selected creditors are produced in one batch rather than one
        /// by one.
        /// </summary>
        public bool генерироватьПакетно;
        public DebtorFullInfo должник;
        public ManagerFullInfo управляющий;
        /// <summary>
        /// Procedure is untyped, so any shape is passed through to the template as is.
        /// </summary>
        public object процедура;
        public ModelMeetingForMeetingNotification собрание;
        public List<ModelMeetingParticipantForMeetingNotification> выбранныеКредиторы;
        /// <summary>
        /// Tells whether a manager signature is present; подписьАУ holds the signature itself.
        /// </summary>
        public bool наличиеПодписи;
        public string подписьАУ;
        public bool добавитьВДелопроизводство;
        /// <summary>
        /// Mask string for outgoing mail; its format is not checked here.
        /// </summary>
        public string mailOutMask;
    }

    /// <summary>
    /// Options the user picks before generating notices, together with the creditors to receive
    /// them.
    /// </summary>
    public class ModelForGenerateNotification
    {
        /// <summary>
        /// Whether the generated files are saved to ФХ; the PDF options carry the path as путьДоФХ.
        /// </summary>
        public bool сохранятьВФХ;
        public bool генерироватьПакетно;
        public bool добавитьПодписьАУ;
        public bool добавитьВДелопроизводство;
        /// <summary>
        /// Количество выбранных кредиторов для генерации уведомлений
        /// С текущей версии для полной формы собрания это будет все в списке
        /// </summary>
        public List<ModelMeetingParticipantForMeetingNotification> выбранныеКредиторы;
    }

    /// <summary>
    /// Options for PDF output of the notices.
    /// </summary>
    public class ModelForGenerateNotificationInPDF
    {
        /// <summary>
        /// Target location under ФХ for the saved PDF files.
        /// </summary>
        public string путьДоФХ;
        public bool добавитьПодписьАУ;
        public bool открытьПапкуПослеСохранения;
        public bool генерироватьПакетно;
        public bool добавитьВДелопроизводство;
        /// <summary>
        /// When set, the output is saved as an archive instead of as separate files.
        /// </summary>
        public bool сохранитьКакАрхив;
        /// <summary>
        /// Certificate used for signing, passed as a string.
        /// </summary>
        public string сертификат;
    }
}
