using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Ответ JSON для запроса прихода писем в синхр. решении РПСС.
  /// </summary>
  public class ResultDocsResponse
  {
    /// <summary>
    /// Отправно ли сообщение успешно.
    /// </summary>
    public bool IsOK { get; set; }

    /// <summary>
    /// Сообщение.
    /// </summary>
    public string Message { get; set; }

    /// <summary>
    /// Файлы по датам прихода.
    /// </summary>
    public IDictionary<DateTime, byte[]> FilesByDate { get; set; }
  }
}
