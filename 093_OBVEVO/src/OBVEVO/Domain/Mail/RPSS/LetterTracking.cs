using System;

namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Информация по отслеживанию
  /// </summary>
  public class LetterTracking
  {
    /// <summary>
    /// Трек-номер.
    /// </summary>
    public string TrackNumber { get; set; }

    /// <summary>
    /// Статус доставки.
    /// </summary>
    public Status DeliveryStatus { get; set; } = Status.Unknown;

    /// <summary>
    /// Выполнен ли поиск без ошибок.
    /// </summary>
    /// <remarks>
    /// False в случае, если что-то пошло не так, например, не найден номер отправления.
    /// Свойство Status - это не то же самое, Status может иметь значение "Pending" (Ожидает отправки) и IsOK при это равно true.
    /// </remarks>
    public bool IsOK { get; set; }

    /// <summary>
    /// Статус обработки запроса.
    /// </summary>
    public string Message { get; set; }

    /// <summary>
    /// Дата отправки письма в Почту России.
    /// </summary>
    /// <remarks>
    /// Null, если письмо ещё не отправлено.
    /// Может, почему-то, не совпадать в dispatchDate, если статус еще не подтверждён системой РПСС.
    /// </remarks>
    public DateTime? RussianPostSended { get; set; }

    /// <summary>
    /// Коды статусов, точь в точь как перечислены в сервисе РПСС.
    /// </summary>
    public enum Status
    {
      /// <summary>
      /// Неизвестно.
      /// </summary>
      Unknown = 0,

      /// <summary>
      /// Ожидает отправки подрядчиком.
      /// </summary>
      Pending = 1,

      /// <summary>
      /// Отправлено на доставку подрядчиком. 
      /// </summary>
      SubmittedToEPS = 2,

      /// <summary>
      /// Ошибка отправки.
      /// </summary>
      SendError = 3,

      /// <summary>
      /// Принято в обработку. Номер отправления зарегистрирован.
      /// </summary>
      Accepted = 4,

      /// <summary>
      /// В процессе обработки почтовой службой.
      /// </summary>
      Processing = 5,

      /// <summary>
      /// Доставлено электронно.
      /// </summary>
      DeliveredElectronically = 6,

      /// <summary>
      /// Передано на печать.
      /// </summary>
      SentToPrint = 7,

      /// <summary>
      /// Ошибка обработки. Письмо исключено из зоны ответственности ЕПРОС, учет исходящей корреспонденции приостанавливается. Требуется обработка ошибки.
      /// </summary>
      ProcessingError = 8
    }
  }
}
