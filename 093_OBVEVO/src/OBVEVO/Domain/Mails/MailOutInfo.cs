using System;

using OBVEVO.Domain.PacketRequest;

namespace OBVEVO.Domain.Mails
{
  /// <summary>
  /// Информация по отправляемому в ЕПРОС письму.
  /// </summary>
  public class MailOutInfo
  {
    /// <summary>
    /// Связанный обмен сообщениями.
    /// </summary>
    public Guid ManProcId { get; set; }

    /// <summary>
    /// Дата отправки.
    /// </summary>
    public DateTime SendDate { get; set; }

    /// <summary>
    /// Начало ожидания. Отсчет начинается с момента отправки.
    /// </summary>
    public DateTime ResponseWaitingDate { get; set; }

    /// <summary>
    /// Номер отправления.
    /// </summary>
    public string MailNumber { get; set; }

    /// <summary>
    /// Получатель (физ. лицо - "Фамилия Имя Отчество", юр. лицо - сокращенное или полное наименование).
    /// </summary>
    public string RecipientName { get; set; }

    /// <summary>
    /// Получатель - ИНН. Не для физ.лица!
    /// </summary>
    public string RecipientINN { get; set; }

    /// <summary>
    /// Получатель - адрес в "свободной форме".
    /// </summary>
    public string RecipientAddress { get; set; }

    /// <summary>
    /// Вид запроса.
    /// </summary>
    public RequestTypeEnum RequestType { get; set; }

    /// <summary>
    /// Прикладывать отчет.
    /// </summary>
    public bool IncludeReport { get; set; }

    /// <summary>
    /// Информация по отчёту.
    /// </summary>
    public string ReportString { get; set; }

    /// <summary>
    /// Наименование письма ("Подведение итогов процедуры и результатах проведения ликвидации кредитной организации" и т.д.)
    /// </summary>
    public string DocumentName { get; set; }

    /// <summary>
    /// Тип данных (xml,json).
    /// </summary>
    public MeasureReportType MeasureReportType { get; set; }

    /// <summary>
    /// Информация по лицам.
    /// </summary>
    public PersonInfo[] PacketRequestPersons { get; set; }

    /// <summary>
    /// Id сообщения (письма?) в ЕПРОС.
    /// </summary>
    public string RpssId { get; set; }

    /// <summary>
    /// Статус отправленного сообщения.
    /// </summary>
    public RpssMailStatus RpssStatus { get; set; }

    /// <summary>
    /// Дата создания сообщения (письма?) в ЕПРОС.
    /// </summary>
    public DateTime RpssCreateDate { get; set; }

    /// <summary>
    /// Пути к прикрепленным файлам (письмо и заявка об участии).
    /// </summary>
    public string[] AttachedFiles { get; set; }
  }
}
