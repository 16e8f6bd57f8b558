using MIRENOR.API.Enums;

namespace MIRENOR.App.Domain
{
    /// <summary>
    /// Класс с описанием сертификата.
    /// </summary>
    public class CertificateInfo
    {
        /// <summary>
        /// Серийный номер сертификата.
        /// </summary>
        public string SerialNumber { get; set; }

        /// <summary>
        /// Кому выдан.
        /// </summary>
        public string UserName { get; set; }

        /// <summary>
        /// Название удостоверяющего центра УЦ.
        /// </summary>
        public string VerificationCenterName { get; set; }

        /// <summary>
        /// Срок действия сертификата (начало).
        /// </summary>
        public string ValidDateStart { get; set; }

        /// <summary>
        /// Срок действия сертификата (конец).
        /// </summary>
        public string ValidDateFinish { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public string INN { get; set; }
    }

    /// <summary>
    /// Класс с описанием почтового отправления.
    /// </summary>
    public class MailInfo
    {
        /// <summary>
        /// Наименование файла PDF.
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Получатель.
        /// </summary>
        public string Recepient { get; set; }

        /// <summary>
        /// Адрес получателя.
        /// </summary>
        public string RecepientAddress { get; set; }

        /// <summary>
        /// Тема письма.
        /// </summary>
        public string LetterTitle { get; set; }

        /// <summary>
        /// Категория письма.
        /// </summary>
        public MailCategory MailCategory { get; set; }

        /// <summary>
        /// ИНН получателя.
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// КПП получателя.
        /// </summary>
        public string KPP { get; set; }

        /// <summary>
        /// СНИЛС получателя.
        /// </summary>
        public string SNILS { get; set; }

        /// <summary>
        /// Отправление без разряда.
        /// </summary>
        public bool MailWithoutRank { get; set; } = true;

        /// <summary>
        /// Является ли адресат физическим лицом.
        /// </summary>
        public bool RecepientIsPerson { get; set; }

        /// <summary>
        /// Адрес для возврата отправления.
        /// </summary>
        public string AddressForReturn { get; set; }

        /// <summary>
        /// Без возврата отправления.
        /// </summary>
        public bool NoReturn { get; set; } = true;

        /// <summary>
        /// Номер письма.
        /// </summary>
        public string LetterNumber { get; set; }

        /// <summary>
        /// Комментарий отправителя.
        /// </summary>
        public string SenderComment { get; set; }

        /// <summary>
        /// Тип уведомления.
        /// </summary>
        public string NotificationType { get; set; }

        /// <summary>
        /// Дополнительные сведения об адресате.
        /// </summary>
        public string AddressAdditionalInfo { get; set; }

        /// <summary>
        /// Особые отметки на оборотной стороне ф.103.
        /// </summary>
        public string LetterCommentaryF103 { get; set; }

        /// <summary>
        /// Ссылка на М4Д.
        /// </summary>
        public string M4D_Reference { get; set; }

        /// <summary>
        /// Информация о М4Д.
        /// </summary>
        public string M4D_Info { get; set; }

        /// <summary>
        /// Информация о ЭЦП.
        /// </summary>
        public CertificateInfo Certificate { get; set; }

        /// <summary>
        /// Тип или типы возникших в процессе валидации PDF ошибки.
        /// </summary>
        public PDFValidationErrors PDFValidationErrors { get; set; }

        /// <summary>
        /// Поля сведений о доставке, не прошедшие проверку.
        /// </summary>
        public DeliveryDetailsNoValidFields DeliveryDetailsNoValidFields { get; set; }

        /// <summary>
        /// Тип или типы возникших в процессе валидации SIG ошибки.
        /// </summary>
        public SignatureValidationErrors SignatureValidationErrors { get; set; } = SignatureValidationErrors.NotSigned;

        /// <summary>
        /// Хэш PDF файла.
        /// </summary>
        public string PdfHash { get; set; }

        /// <summary>
        /// Хэш файла подписи.
        /// </summary>
        public string SigHash { get; set; }
    }
}
