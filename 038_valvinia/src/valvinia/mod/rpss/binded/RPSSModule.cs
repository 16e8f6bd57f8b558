/*
 * Application-side facade over the RPSS service module, working in the domain's request and
 * response types. SendLetter maps a SendLetterRequest, attaches the API credentials and orders
 * dispatch. CheckLetter maps a dispatch status reply to LetterTracking. GetResultDocs fetches
 * closing documents for an INN over a date range.
 */
using valvinia.mod.rpss;
using valvinia.mod.rpss.bind_ama;
using gartaro.mod.modules.rpss;
using OBVEVO.Domain.Mail.RPSS;
using System;

namespace valvinia.mod.rpss.binded
{
    public class RPSSModule : Module
    {
        /// <summary>
        /// Init is static because it must run inside the base constructor call, before this
        /// instance exists.
        /// </summary>
        public RPSSModule() : base(String.Empty, Init())
        {
        }

        public SendLetterResponse SendLetter(SendLetterRequest sendLetterRequest, ApiAuthData authData)
        {
            // MapToНаОтправку throws ArgumentNullException for a null request and
            // ArgumentException for an unmapped request type, and both propagate out of
            // SendLetter.
            var request = sendLetterRequest.MapToНаОтправку();
            
            var auth = new Данные_авторизации()
            {
                id = authData?.ID,
                токен = authData?.Token
            };
            var response = Заказать_отправку(request, auth);

            return new SendLetterResponse
            {
                LetterId = response.id_Letter_Message,
                IsOK = response.ok,
                Message = response.message ?? String.Empty
            };
        }

        public LetterTracking CheckLetter(string letterId)
        {
            var response = Проверить_отправку(letterId);
            // A null service reply gives null instead of throwing, which MapToLetterTracking would
            // do.
            if (response == null)
                return null;
            return response.MapToLetterTracking();
        }

        public ResultDocsResponse GetResultDocs(string inn, string apiId, string apiToken, DateTime startDate, DateTime endDate)
        {
            // Only the INN is validated; the date range and credentials are passed through as
            // given.
            if (String.IsNullOrEmpty(inn))
                throw new ArgumentException("Значение параметра не может быть пустым!", nameof(inn));

            this.GetNow();
            var auth = new Данные_авторизации()
            {
                id = apiId,
                токен = apiToken,
            };
            var result = Получить_закрывающие_документы(inn, startDate, endDate, auth);
            return result == null ? null : 
                new ResultDocsResponse()
                {
                    IsOK = result.ok,
                    Message = result.message ?? String.Empty,
                    FilesByDate = result.zip_архивы
                };
        }

        private static valvinia.mod.rpss.bind_ama.IМетоды Init()
        {
            return new Методы();
        }
    }
}
