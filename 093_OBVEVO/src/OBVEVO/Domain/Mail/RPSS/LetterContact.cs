namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Данные адресата (получателя или отправителя).
  /// </summary>
  public class LetterContact
  {
    /// <summary>
    /// Является ли адресат физическим лицом.
    /// </summary>
    public bool IsPerson { get; set; }

    /// <summary>
    /// Фамилия.
    /// </summary>
    public string LastName { get; set; }

    /// <summary>
    /// Имя.
    /// </summary>
    public string FirstName { get; set; }

    /// <summary>
    /// Отчество.
    /// </summary>
    public string MiddleName { get; set; }

    /// <summary>
    /// ИНН.
    /// </summary>
    public string INN { get; set; }

    /// <summary>
    /// Полное имя.
    /// </summary>
    /// <remarks>
    /// Обязательный параметр.
    /// </remarks>
    public string FullName { get; set; }

    /// <summary>
    /// Адрес (строка целиком с индексами и т.д.)
    /// </summary>
    /// <remarks>
    /// Обязательный параметр.
    /// </remarks>
    public string Address { get; set; }
  }
}
