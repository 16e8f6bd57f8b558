using System;
using App.Resources;

namespace Api
{
  /// <summary>
  /// Техническая ошибка запроса
  /// </summary>
  public class ApiException : Exception
  {
    /// <summary>
    /// The parameterless form passes a null inner exception; the message always comes from the
    /// string table.
    /// </summary>
    public ApiException() : this(null) { }

    /// <param name="inner"></param>
    public ApiException(Exception inner) : base(StringTable.ch(), inner) { }
  }
}
