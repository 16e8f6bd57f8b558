namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Ответ на отправку письма в ЕПРОС.
  /// </summary>
  public class SendLetterResponse
  {
    /// <summary>
    /// Id отправленного письма.
    /// </summary>
    public int LetterId { get; set; }

    /// <summary>
    /// Отправно ли сообщение успешно.
    /// </summary>
    public bool IsOK { get; set; }
    
    /// <summary>
    /// Сообщение о результатах отправки.
    /// </summary>
    public string Message { get; set; }
  }
}
