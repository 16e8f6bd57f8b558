using OBVEVO.Domain.PacketRequest;

namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Реквизиты письма
  /// </summary>
  public class LetterRequisites
  {
    /// <summary>
    /// Название письма.
    /// </summary>
    /// <remarks>
    /// Обязательный параметр.
    /// </remarks>    
    public string Title { get; set; }

    /// <summary>
    /// Дата отправки.
    /// </summary>
    /// <remarks>
    /// Обязательный параметр.
    /// </remarks>    
    public string SendDate { get; set; }

    /// <summary>
    /// Регистрационный номер.
    /// </summary>
    /// <remarks>
    /// Обязательный параметр.
    /// </remarks>        
    public string RegNumber { get; set; }

    /// <summary>
    /// Вид сообщения для отправки.
    /// </summary>
    /// <remarks>
    /// Обязательный параметр.
    /// </remarks>        
    public RequestTypeEnum RequestType { get; set; }
  }
}
