using System;
using System.Text.RegularExpressions;
using OBVEVO.Domain.CreditorMeetings.Delivery;
using OBVEVO.Domain.CreditorMeetings.Document;
using OBVEVO.Domain.Search;
using static OBVEVO.Data.AssemblyRepresentativeDS;
using static OBVEVO.Data.ManagerDS;

namespace GARTARO.Data.CS.CreditorMeeting.Helpers
{
    /// <summary>
    ///     Маппер для конвертации различных форматов в DeliveryDetails (Интеграция с systemUPD)
    /// </summary>
    public static class DeliveryDetailsMapper
    {
        private const string ContactTypeNatural = "natural";

        /// <summary>
        ///     Создать DeliveryDetails из контакта и менеджера
        /// </summary>
        /// <param name="contact">Контакт с его данными</param>
        /// <param name="manager">Данные конкурсного управляющего</param>
        /// <returns>DeliveryDetails для systemUPD</returns>
        public static DeliveryDetails MapFromSearchResultAndManager(ContactSearchResult contact, ManagerRow manager)
        {
            // Only the exact, case-sensitive value "natural" selects a natural-person recipient;
            // any other contact type, including null, maps to a legal entity.
            var isNaturalPerson = contact.ContactType == ContactTypeNatural;

            // Возвращаем формат DeliveryDetails
            return new DeliveryDetails
            {
                // Имя файла в базе данных
                FILE_NAME = null,

                // Адрес получателя (из CorrespondenceAddress или AddressF контакта)
                // Индекс из начала адреса удаляется
                ADDRESSLINE_TO = GetCorrespondenceAddress(contact),

                // Тип получателя: Физическое или Юридическое лицо
                RECIPIENT_TYPE = isNaturalPerson ? RecipientType.Individual : RecipientType.LegalEntity,

                // ФИО получателя или наименование организации
                RECIPIENT = contact.Title,

                // Номер письма
                LETTER_REG_NUMBER = null,

                // Категория почтового отправления
                MAILCATEGORY = MailCategory.Standard,

                // Адрес возврата из данных управляющего
                ADDRESSLINE_RETURN = manager.c_address,

                // СНИЛС физического лица
                SNILS = null,

                // ИНН получателя
                INN = contact.INN,

                // КПП юридического лица
                KPP = null,

                // Тема отправления
                LETTER_TITLE = null,

                // Есть ли заказное уведомление
                WOMAILRANK = false,

                // Дополнительная информация
                ADDITIONAL_INFO = null,

                // Комментарий
                LETTER_COMMENT = null,

                // Вид уведомления
                NOTIFICATIONTYPE = null,

                // Комментарий отправителя
                SENDERCOMMENT = null,

                // Без возврата
                NO_RETURN = true,

                M4D_REFERENCE = null,

                M4D_INFO = null
            };
        }

        /// <summary>
        ///     Создать DeliveryDetails из собрания кредиторов и информации об участнике
        /// </summary>
        /// <param name="repr">О представителе собрания</param>
        /// <param name="manager">Данные конкурсного управляющего</param>
        /// <returns>DeliveryDetails для systemUPD</returns>
        public static DeliveryDetails MapFromRepresentativeAndManager(AssemblyRepresentativeRow repr, ManagerRow manager)
        {
            // Возвращаем формат DeliveryDetails
            return new DeliveryDetails
            {
                // Имя файла в базе данных
                FILE_NAME = null,

                // Адрес получателя
                ADDRESSLINE_TO = RemovePostalCodeFromAddress(repr.address),

                // Тип получателя: Физическое или Юридическое лицо
                RECIPIENT_TYPE = RecipientType.Individual,

                // ФИО получателя или наименование организации
                RECIPIENT = repr.name,

                // Номер письма
                LETTER_REG_NUMBER = null,

                // Категория почтового отправления
                MAILCATEGORY = MailCategory.Standard,

                // Адрес возврата из данных управляющего
                ADDRESSLINE_RETURN = manager.c_address,

                // СНИЛС физического лица
                SNILS = null,

                // ИНН получателя
                INN = null,

                // КПП юридического лица
                KPP = null,

                // Тема отправления
                LETTER_TITLE = null,

                // Есть ли заказное уведомление
                WOMAILRANK = false,

                // Дополнительная информация
                ADDITIONAL_INFO = null,

                // Комментарий
                LETTER_COMMENT = null,

                // Вид уведомления
                NOTIFICATIONTYPE = null,

                // Комментарий отправителя
                SENDERCOMMENT = null,

                // Без возврата
                NO_RETURN = true,

                M4D_REFERENCE = null,

                M4D_INFO = null
            };
        }

        /// <summary>
        ///     Создать DeliveryDetails из собрания кредиторов и информации об участнике
        /// </summary>
        /// <param name="member">Информация об участнике собрания</param>
        /// <param name="manager">Данные конкурсного управляющего</param>
        /// <returns>DeliveryDetails для systemUPD</returns>
        public static DeliveryDetails MapFromMemberInfoAndManager(PrintMemberInfo member, ManagerRow manager)
        {
            // Возвращаем формат DeliveryDetails
            return new DeliveryDetails
            {
                // Имя файла в базе данных
                FILE_NAME = null,

                // Адрес получателя
                ADDRESSLINE_TO = RemovePostalCodeFromAddress(member.Address),

                // Тип получателя: Физическое или Юридическое лицо
                RECIPIENT_TYPE = RecipientType.Individual,

                // ФИО получателя или наименование организации
                RECIPIENT = member.FullName,

                // Номер письма
                LETTER_REG_NUMBER = null,

                // Категория почтового отправления
                MAILCATEGORY = MailCategory.Standard,

                // Адрес возврата из данных управляющего
                ADDRESSLINE_RETURN = manager.c_address,

                // СНИЛС физического лица
                SNILS = null,

                // ИНН получателя
                INN = null,

                // КПП юридического лица
                KPP = null,

                // Тема отправления
                LETTER_TITLE = null,

                // Есть ли заказное уведомление
                WOMAILRANK = false,

                // Дополнительная информация
                ADDITIONAL_INFO = null,

                // Комментарий
                LETTER_COMMENT = null,

                // Вид уведомления
                NOTIFICATIONTYPE = null,

                // Комментарий отправителя
                SENDERCOMMENT = null,

                // Без возврата
                NO_RETURN = true,

                M4D_REFERENCE = null,

                M4D_INFO = null
            };
        }

        /// <summary>
        ///     Удаляет индекс из начала адреса, если он есть
        /// </summary>
        /// <param name="address">Исходный адрес</param>
        /// <returns>Адрес без индекса в начале</returns>
        private static string RemovePostalCodeFromAddress(string address)
        {
            // Null and empty input come back unchanged, so a missing address stays null or empty
            // instead of throwing inside Regex.
            if (string.IsNullOrEmpty(address))
                return address;

            // Паттерн: 6 цифр в начале, за которыми следует пробел, запятая или другой разделитель
            // Примеры: "414004 Россия...", "414004, Россия..."
            var postalCodePattern = @"^\s*(\d{6})[\s,]+";

            // The pattern is anchored at the start, so only a leading six-digit code is removed;
            // "Россия, 414004, ..." keeps its code. Seven digits in a row do not match, because
            // the seventh is neither whitespace nor a comma.
            var match = Regex.Match(address, postalCodePattern);
            // Leading spaces, the code and every following space or comma are removed together, so
            // "  414004,  Россия" becomes "Россия". Only one leading code is removed, since the
            // anchor matches once.
            if (match.Success)
            {
                // Удаляем совпавшую часть (индекс и следующие за ним разделители) в начале строки
                return Regex.Replace(address, postalCodePattern, "");
            }

            // Addresses that do not start with a six-digit code, such as "Россия 414004", are
            // returned exactly as given, including any leading whitespace.
            return address;
        }

        /// <summary>
        ///     Получить почтовый адрес из ContactSearchResult
        ///     Приоритет: CorrespondenceAddress -> AddressF -> null
        /// </summary>
        private static string GetCorrespondenceAddress(ContactSearchResult contact)
        {
            // Сначала пробуем почтовый адрес
            if (!string.IsNullOrWhiteSpace(contact.СorrespondenceAddress))
                return RemovePostalCodeFromAddress(contact.СorrespondenceAddress);

            // Затем фактический адрес
            if (!string.IsNullOrWhiteSpace(contact.AddressF))
                return RemovePostalCodeFromAddress(contact.AddressF);

            // A contact with neither address filled in gets a null recipient address.
            // Whitespace-only addresses count as empty and are skipped rather than cleaned.
            return null;
        }
    }
}
