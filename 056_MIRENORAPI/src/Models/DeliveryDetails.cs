using System.ComponentModel.DataAnnotations;
using MIRENOR.API.Enums;

namespace MIRENOR.API.Models;

/// <summary>
/// Metadata of one mail item; the attributes take effect only when run through DataAnnotations
/// validation.
/// </summary>
public partial class DeliveryDetails
{
    /// <summary>
    /// Имя файла
    /// </summary>
    [Required]
    [MaxLength(50)]
    public string FILE_NAME { get; set; }

    /// <summary>
    /// Адрес назначения
    /// </summary>
    [Required]
    public string ADDRESSLINE_TO { get; set; }

    /// <summary>
    /// Тип получателя
    /// </summary>
    [Required]
    public RecipientType RECIPIENT_TYPE { get; set; }

    /// <summary>
    /// Название организации или ФИО адресата
    /// </summary>
    [Required]
    [MaxLength(147)]
    public string RECIPIENT { get; set; }

    /// <summary>
    /// СНИЛС адресата
    /// </summary>
    [StringLength(14, MinimumLength = 11)]
    [RegularExpression(@"^\d{3}-?\d{3}-?\d{3} ?\d{2}$", ErrorMessage = "Неверный формат СНИЛС")]
    public string? SNILS { get; set; }

    /// <summary>
    /// ИНН адресата
    /// </summary>
    [RegularExpression(@"^(\d{10}|\d{12})$", ErrorMessage = "ИНН должен содержать 10 или 12 цифр")]
    public string? INN { get; set; }

    /// <summary>
    /// КПП адресата
    /// </summary>
    [StringLength(9, MinimumLength = 9)]
    [RegularExpression(@"^\d{9}$", ErrorMessage = "КПП должен содержать 9 цифр")]
    public string? KPP { get; set; }

    /// <summary>
    /// Регистрационный номер отправления
    /// </summary>
    [MaxLength(30)]
    public string? LETTER_REG_NUMBER { get; set; }

    /// <summary>
    /// Заголовок письма
    /// </summary>
    [MaxLength(200)]
    public string? LETTER_TITLE { get; set; }

    /// <summary>
    /// Категория почтового отправления
    /// </summary>
    [Required]
    public MailCategory MAILCATEGORY { get; set; }

    /// <summary>
    /// Адрес возврата
    /// </summary>
    [Required]
    public string ADDRESSLINE_RETURN { get; set; }

    /// <summary>
    /// Отключить проверку адреса назначения
    /// </summary>
    public bool WOMAILRANK { get; set; }

    /// <summary>
    /// Дополнительная информация
    /// </summary>
    [MaxLength(30)]
    public string? ADDITIONAL_INFO { get; set; }

    /// <summary>
    /// Комментарий об отправлении
    /// </summary>
    [MaxLength(200)]
    public string? LETTER_COMMENT { get; set; }

    /// <summary>
    /// Тип уведомления
    /// </summary>
    public string? NOTIFICATIONTYPE { get; set; }

    /// <summary>
    /// Дополнительная информация об отправлении
    /// </summary>
    [MaxLength(30)]
    public string? SENDERCOMMENT { get; set; }

    /// <summary>
    /// Не возвращать документы отправителю
    /// </summary>
    public bool NO_RETURN { get; set; }

    /// <summary>
    /// М4Д - Номер второй страницы сопроводительного документа (уведомление, опись и т.д.)
    /// </summary>
    [MaxLength(500)]
    public string? M4D_REFERENCE { get; set; }

    /// <summary>
    /// М4Д - Запрашиваемая информация об отправлении для второй страницы сопроводительного документа
    /// </summary>
    [MaxLength(500)]
    public string? M4D_INFO { get; set; }
}
