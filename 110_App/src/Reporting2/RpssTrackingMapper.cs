using System;
using valvinia.mod.rpss;
using OBVEVO.Domain.Mail.RPSS;

namespace Reporting2;

/// <summary>
/// Предоставляет методы расширения для типа <see cref="Об_отправке"/>.
/// </summary>
public static class RpssTrackingMapper
{
    /// <summary>
    /// Метод расширения класса SendLetterTracking que retorna a instância correspondente da classe LetterTracking.
    /// </summary>
    /// <param name="tracking">Parâmetros retornados da requisição para a rastreabilidade do status da carta enviada do RPSS, no formato do serviço.</param>
    /// <returns>Parâmetros retornados da requisição para a rastreabilidade do status da carta enviada do RPSS.</returns>
    /// <exception cref="ArgumentNullException"></exception>
    public static LetterTracking ToLetterTracking(this Об_отправке tracking)
    {
        if (tracking == null) throw new ArgumentNullException(nameof(tracking));

        DateTime? sendDate = default;
        // An unparsable or empty date leaves the send date null instead of failing; parsing
        // follows the current culture.
        if (DateTime.TryParse(tracking.дата_передачи_на_почту, out var date)) sendDate = date;

        return new LetterTracking()
        {
            TrackNumber = tracking.шпи ?? string.Empty,
            DeliveryStatus = ToStatus(tracking.статус),
            IsOK = tracking.ok,
            Message = tracking.message ?? string.Empty,
            RussianPostSended = sendDate
        };
    }

    /// <summary>
    /// Método privado de extensão da classe enum Статус_отправки que retorna a instância correspondente da classe enum LetterTracking.Status.
    /// </summary>
    /// <param name="статус">Status da carta enviada.</param>
    /// <returns>O status da carta enviada.</returns>
    private static LetterTracking.Status ToStatus(Статус_отправки статус)
    {
        // Any service status not listed, including values added later, is reported as Unknown.
        return статус switch
        {
            Статус_отправки.unknown => LetterTracking.Status.Unknown,
            Статус_отправки.pending => LetterTracking.Status.Pending,
            Статус_отправки.submitted_to_eps => LetterTracking.Status.SubmittedToEPS,
            Статус_отправки.send_error => LetterTracking.Status.SendError,
            Статус_отправки.accepted => LetterTracking.Status.Accepted,
            Статус_отправки.processing => LetterTracking.Status.Processing,
            Статус_отправки.delivered_electronically => LetterTracking.Status.DeliveredElectronically,
            Статус_отправки.sent_to_print => LetterTracking.Status.SentToPrint,
            Статус_отправки.processing_error => LetterTracking.Status.ProcessingError,
            _ => LetterTracking.Status.Unknown
        };
    }
}
