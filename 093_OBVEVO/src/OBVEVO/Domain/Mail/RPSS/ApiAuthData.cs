namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Данные для аутентификации в API.
  /// </summary>
  public class ApiAuthData
  {
    /// <summary>
    /// Идентификатор управляющей компании.
    /// </summary>
    public string ID { get; set; }

    /// <summary>
    /// Токен управляющего.
    /// </summary>
    public string Token { get; set; }
  }
}
