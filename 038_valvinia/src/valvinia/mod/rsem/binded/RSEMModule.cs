/*
 * Application-side facade over the RSEM mailing service with two send paths, one for reports to
 * creditors and one for prepared e-mail letters. Each maps its model to На_отправку, fills the
 * contract number from the bridge and calls the inherited Заказать_отправку. Any exception is
 * logged, forwarded to the bridge and turned into a return value or callback instead of being
 * rethrown. The two methods report results differently: SendByCreditorModel returns an error text,
 * SendByEmailLetterModel returns the message id and reports through the callback.
 */
using valvinia.mod.rsem.bind_ama;
using gartaro.mod.modules.rsem;
using log4net;
using OBVEVO.Domain.MassReport.CreditorSent;
using OBVEVO.Domain.Mails;
using System;

namespace valvinia.mod.rsem.binded
{
    public class RSEMModule : valvinia.mod.rsem.Module
    {
        private readonly IModuleRsemBridge _bridge;

        public RSEMModule(IModuleRsemBridge bridge) : base(String.Empty, new Методы(bridge))
        {
            _bridge = bridge;
        }

        /// <summary>
        /// Returns the service message on failure and null on success. An exception returns
        /// the exception message, so it is reported as a failure.
        /// </summary>
        public string SendByCreditorModel(CreditorSentModel sentData)
        {
            try
            {
                // The contract number always comes from the bridge here and is null when there is
                // no bridge.
                var request = sentData.MapToНа_отправку(_bridge?.GetContractNumber()); 
                var response = base.Заказать_отправку(request);

                if (!response.ok)
                    return response.message;
            }
            catch (Exception ex)
            {
                _log.Error($"Модуль RSEM: Необработанная ошибка!", ex);
                _bridge?.SendExceptionInfo(ex.GetType().ToString(), ex.Message, ex.StackTrace);
                return ex.Message;
            }
            return null;
        }

        public string SendByEmailLetterModel(EmailLetterModel model, Action<bool, string> callback = null)
        {
            try
            {
                // The caller's model is changed: an empty contract number is replaced with the
                // bridge's value, and an existing one is kept.
                if (String.IsNullOrEmpty(model.ContractNumber))
                    model.ContractNumber = _bridge?.GetContractNumber();

                var request = model.MapToНаОтправку();
                var response = base.Заказать_отправку(request);
                if (response.ok)
                {
                    callback?.Invoke(true, $"Эл. письмо в адрес {model.To?.Email} успешно отправлено.");
                    // Success returns the service's message id and calls the callback with true.
                    return response.id_Email_Message;
                }

                // The log entry adds the contract number, sender and manager INN that the callback
                // text leaves out.
                _log.Error(
                    $"Эл. письмо в адрес {model.To?.Email} не отправлено.{Environment.NewLine}" +
                    $"Причина: \"{response.message}\"{Environment.NewLine}" +
                    $"Номер договора: {model.ContractNumber};{Environment.NewLine}" +
                    $"АУ: {model.From?.Name};{Environment.NewLine}" +
                    $"ИНН: {model.Manager?.INN}.");

                callback?.Invoke(false, 
                    $"Эл. письмо в адрес {model.To?.Email} не отправлено.{Environment.NewLine}{Environment.NewLine}" +
                    $"Причина: \"{response.message}\"");
            }
            catch (Exception ex)
            {
                _log.Error($"Модуль RSEM: Необработанная ошибка!", ex);
                _bridge?.SendExceptionInfo(ex.GetType().ToString(), ex.Message, ex.StackTrace);
                // The exception path shows a fixed text about the zip archive rather than
                // ex.Message, unlike SendByCreditorModel.
                callback?.Invoke(false,
                    $"Не удалось отправить заявку на открытие счетов в ПАО \"Совкомбанк\"!{Environment.NewLine}{Environment.NewLine}" +
                    $"Пожалуйста, убедитесь, что прилагаемый zip-архив удовлетворяет следующим условиям и повторите попытку:" +
                    $"{Environment.NewLine}- размер файла не более 20MB" +
                    $"{Environment.NewLine}- в архиве присутствует Excel-таблица с заявкой" +
                    $"{Environment.NewLine}- добавлены все необходимые документы");
            }
            // Both a refused send and an exception end here with null, so callers can tell them
            // apart only through the callback.
            return null;
        }
    }
}
