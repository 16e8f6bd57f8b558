using System;
using OBVEVO.Domain.Mail.RPSS;

namespace gartaro.mod.modules.rpss
{
    /// <summary>
    /// Маппинг между объектами
    /// </summary>
    public static class ОбОтправкеMapper
    {
        /// <summary>
        /// Builds LetterTracking from the service reply and throws on a null reply.
        /// </summary>
        public static LetterTracking MapToLetterTracking(this valvinia.mod.rpss.Об_отправке response)
        {
            if (response == null)
                throw new System.ArgumentNullException(nameof(response));

            // Парсим дату передачи на почту
            DateTime? russianPostSended = null;
            // The date is parsed with the current culture; text that is empty or unparsable gives
            // null, not an error.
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
            // Maps status values one to one.
            switch (status)
            {
                case valvinia.mod.rpss.Статус_отправки.сформирован:
                    return LetterTracking.Status.Сформирован;
                case valvinia.mod.rpss.Статус_отправки.в_подготовке:
                    return LetterTracking.Status.ВПодготовке;
                case valvinia.mod.rpss.Статус_отправки.принят:
                    return LetterTracking.Status.Принят;
                case valvinia.mod.rpss.Статус_отправки.готовится_к_отправке:
                    return LetterTracking.Status.ГотовитсяКОтправке;
                case valvinia.mod.rpss.Статус_отправки.передано_в_почтовое_отделение:
                    return LetterTracking.Status.ПереданоВПочтовоеОтделение;
                case valvinia.mod.rpss.Статус_отправки.ошибка:
                    return LetterTracking.Status.Ошибка;
                case valvinia.mod.rpss.Статус_отправки.передано_в_почту_рф:
                    return LetterTracking.Status.ПереданоВПочтуРФ;
                case valvinia.mod.rpss.Статус_отправки.письмо_не_подписано:
                    return LetterTracking.Status.ПисьмоНеПодписано;
                case valvinia.mod.rpss.Статус_отправки.в_архиве:
                    return LetterTracking.Status.ВАрхиве;
                default:
                    // Any unlisted status is reported as Сформирован, so a new service status
                    // looks like a freshly created letter.
                    return LetterTracking.Status.Сформирован;
            }
        }
    }
}
