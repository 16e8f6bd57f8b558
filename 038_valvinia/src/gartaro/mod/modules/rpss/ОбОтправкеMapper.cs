/*
 * Turns the service's dispatch status reply (Об_отправке) into a LetterTracking. The tracking
 * number and message default to empty strings, the ok flag is copied, the dispatch date is parsed
 * when possible, and the service status goes through MapStatus.
 */
using System;
using OBVEVO.Domain.Mail.RPSS;

namespace gartaro.mod.modules.rpss
{
    /// <summary>
    /// Маппинг между объектами
    /// </summary>
    public static class ОбОтправкеMapper
    {
        public static LetterTracking MapToLetterTracking(this valvinia.mod.rpss.Об_отправке response)
        {
            // A null response throws instead of producing an empty tracking object.
            if (response == null)
                throw new System.ArgumentNullException(nameof(response));

            // Парсим дату передачи на почту
            DateTime? russianPostSended = null;
            // DateTime.TryParse uses the current culture; a null or unparseable value leaves
            // RussianPostSended null instead of throwing.
            if (DateTime.TryParse(response.дата_передачи_на_почту, out DateTime parsedDate))
            {
                russianPostSended = parsedDate;
            }

            // Создаем новый объект LetterTracking
            var letterTracking = new LetterTracking
            {
                TrackNumber = response.шпи ?? string.Empty,
                DeliveryStatus = MapStatus(response.статус),
                IsOK = response.ok,
                Message = response.message ?? string.Empty,
                RussianPostSended = russianPostSended
            };

            return letterTracking;
        }

        /// <summary>
        /// Маппинг статуса отправки
        /// </summary>
        private static LetterTracking.Status MapStatus(valvinia.mod.rpss.Статус_отправки status)
        {
            // Maps status values one to one (both enums hold the service's status codes).
            switch (status)
            {
                // Unknown is kept distinct from Pending here; only unlisted values reach the
                // default branch.
                case valvinia.mod.rpss.Статус_отправки.неизвестный:
                    return LetterTracking.Status.Unknown;
                case valvinia.mod.rpss.Статус_отправки.в_ожидании_отправки:
                    return LetterTracking.Status.Pending;
                case valvinia.mod.rpss.Статус_отправки.передано_в_ИС_ЭПС:
                    return LetterTracking.Status.SubmittedToEPS;
                case valvinia.mod.rpss.Статус_отправки.ошибка_при_отправке:
                    return LetterTracking.Status.SendError;
                case valvinia.mod.rpss.Статус_отправки.принято_в_обработку:
                    return LetterTracking.Status.Accepted;
                case valvinia.mod.rpss.Статус_отправки.в_обработке:
                    return LetterTracking.Status.Processing;
                case valvinia.mod.rpss.Статус_отправки.доставлено_электронно:
                    return LetterTracking.Status.DeliveredElectronically;
                case valvinia.mod.rpss.Статус_отправки.направлено_на_печать:
                    return LetterTracking.Status.SentToPrint;
                case valvinia.mod.rpss.Статус_отправки.ошибка_при_обработке:
                    return LetterTracking.Status.ProcessingError;
                default:
                    // Any unlisted status is reported as Pending, so a new service status
                    // looks like a letter not yet sent.
                    return LetterTracking.Status.Pending;
            }
        }
    }
}
