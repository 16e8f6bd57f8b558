using System;

namespace valvinia.wbi.ajax {

  /// <summary>
  /// специальное исключение, содержащее запрошенный статус ответа http
  /// </summary>
  public class BadStatusException : Exception {
    /// <summary>
    /// HTTP status to answer with instead of the default error status.
    /// </summary>
    public int status;
    public BadStatusException(int status, string msg) : base(msg) {
      this.status = status;
    }
  }

  /// <summary>
  /// специальное исключение, которое перехватывается модулем GarlalinExtMdl и преобразуется в стандартный http ком ответ
  /// по постоянному статусу 400
  /// </summary>
  public class BadRequestException : BadStatusException {
    /// <summary>
    /// Always carries status 400 with the given text as the message.
    /// </summary>
    public BadRequestException(string txt) : base(400, txt) {
    }
  }
  
}
