using System;
using AmaCore;
using valvinia.mod.rpss;
using valvinia.mod.rpss.bind_ama;
using OBVEVO.Domain.Mail.RPSS;

namespace Reporting2
{
    /// <summary>
    /// Módulo de integração com a API do RPSS (Росийской почты).
    /// </summary>
    public class RpssLetterClient : Module
    {
        public RpssLetterClient() : base(string.Empty, CreateBindings())
        {
        }

        /// <summary>
        /// Método para realizar o pedido de envio de uma carta ao RPSS.
        /// </summary>
        /// <param name="request">Parâmetros para execução da requisição para envio de uma carta do RPSS.</param>
        /// <param name="auth">Параметры авторизации.</param>
        /// <returns>Retorno do Web service do RPSS</returns>
        public SendLetterResponse SendLetter(SendLetterRequest request, ApiAuthData auth)
        {
            // A null auth sends null credentials instead of throwing.
            var authData = new Данные_авторизации()
            {
                id = auth?.ID,
                токен = auth?.Token
            };
            // A null request throws ArgumentNullException from ToSendRequest.
            var answer = Заказать_отправку(request.ToSendRequest(), authData);

            return new SendLetterResponse()
            {
                LetterId = answer.id_Letter_Message,
                IsOK = answer.ok,
                Message = answer.message ?? string.Empty
            };
        }

        /// <summary>
        /// Método para obter informações de rastreabilidade da carta/encomenda do RPSS.
        /// </summary>
        /// <param name="track">Номер шпи отправления.</param>
        /// <returns>Retorno do Web service do RPSS.</returns>
        public LetterTracking GetLetterTracking(string track)
        {
            var tracking = Проверить_отправку(track);
            // A missing tracking answer returns null instead of a tracking object.
            if (tracking == null) return default;

            return tracking.ToLetterTracking();
        }

        /// <summary>
        /// Método para obter os documentos de fechamento do RPSS no período informado.
        /// </summary>
        /// <param name="sendType">Tipo de envio.</param>
        /// <param name="id">Identificador de autorização.</param>
        /// <param name="token">Token de autorização.</param>
        /// <param name="fromDate">Data inicial do período.</param>
        /// <param name="untilDate">Data final do período.</param>
        /// <returns>Retorno do Web service do RPSS.</returns>
        public ResultDocsResponse GetClosingDocuments(string sendType, string id, string token, DateTime fromDate, DateTime untilDate)
        {
            // A null or empty send type is rejected before any service call is made.
            if (string.IsNullOrEmpty(sendType))
                throw new ArgumentException($"{nameof(sendType)} не может быть пустым", nameof(sendType));

            GetNow();

            var authData = new Данные_авторизации()
            {
                id = id,
                токен = token
            };

            var answer = Получить_закрывающие_документы(sendType, fromDate, untilDate, authData);
            // A missing answer returns null; the zip archives are passed on as given by the
            // service.
            if (answer == null) return default;

            return new ResultDocsResponse()
            {
                IsOK = answer.ok,
                Message = answer.message ?? string.Empty,
                FilesByDate = answer.zip_архивы
            };
        }

        /// <summary>
        /// Método usado para obter o ambiente.
        /// </summary>
        /// <returns>Implementação da interface bind a ser utilizada.</returns>
        private static IМетоды CreateBindings() => new RpssSettingsProvider();
    }

    /// <summary>
    /// Implementação de <see cref="Tested_over_ama_db"/> com as configurações do aplicativo.
    /// </summary>
    public class RpssSettingsProvider : Tested_over_ama_db
    {
        /// <summary>
        /// The service address comes from the PacketSourcePort setting.
        /// </summary>
        public override string url_сервиса_rpss() => AppConfig.Instance().PacketSourcePort;

        public override void Зарегистрировать_Exception(string MESSAGE, string BASE_NAME, string REQUEST_HEADERS)
        {
        }

        public override bool использовать_параметры_прокси(ref string sProxyAddress, ref int nProxyPort, ref string sProxyLogin, ref string sProxyPassword)
        {
            // Proxy details are filled in only when the system proxy setting is on; returning
            // false leaves the ref arguments as they were.
            if (!AppConfig.Instance().UseSystemProxy) return false;

            sProxyAddress = AppConfig.Instance().ProxyHost;
            nProxyPort = AppConfig.Instance().ProxyPort;
            sProxyLogin = AppConfig.Instance().ProxyUser;
            sProxyPassword = AppConfig.Instance().ProxyPassword;
            return true;
        }
    }
}
