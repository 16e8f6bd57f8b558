using System.Runtime.CompilerServices;

namespace MIRENOR.API.Enums;

/// <summary>
/// Категории почтовых отправлений
/// </summary>
public enum MailCategory
{
    /// <summary>
    /// Простое письмо
    /// </summary>
    Standard,

    /// <summary>
    /// Заказное письмо
    /// </summary>
    Registered
}
