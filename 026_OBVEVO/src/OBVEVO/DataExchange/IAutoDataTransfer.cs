using System;

namespace OBVEVO.DataExchange
{
  /// <summary>
  /// Contract for starting and cancelling a settings-driven data transfer that reports messages,
  /// errors and completion through events.
  /// </summary>
  public interface IAutoDataTransfer
  {
    DataTransferSettings CurrentSettings { get; }

    event Action<string> MessageSent;
    event Action<string> ErrorSent;
    event Action DataExchangeFinished;

    void StartDataTransfer(DataTransferSettings settings);
    void CancelDataTransfer();
  }
}
