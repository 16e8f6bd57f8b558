using System;

namespace OBVEVO.DataExchange
{
  /// <summary>
  /// Contract for a transfer stage that reports messages and errors as text.
  /// </summary>
  public interface IDataTransferStage
  {
    event Action<string> MessageSent;
    event Action<string> ErrorSent;
  }
}
