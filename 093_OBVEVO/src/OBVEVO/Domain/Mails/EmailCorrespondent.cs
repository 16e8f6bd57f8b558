namespace OBVEVO.Domain.Mails
{
  /// <summary>
  /// Корреспондент письма (получатель или отправитель).
  /// </summary>
  public class EmailCorrespondent
  {
    /// <summary>
    /// Адрес электронной почты.
    /// </summary>
    public string Email { get; set; }

    /// <summary>
    /// Имя получателя или отправителя.
    /// </summary>
    public string Name { get; set; }
  }
}
