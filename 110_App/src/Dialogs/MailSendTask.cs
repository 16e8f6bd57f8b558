namespace Dialogs
{
    using System;
    using System.Threading.Tasks;
    using OBVEVO.Domain.Mails;
    using OBVEVO.Domain.Mail.RPSS;
    using OBVEVO.Domain.PacketRequest;

    /// <summary>
    /// Обработчик отправки.
    /// </summary>
    public class MailSendTask : Task<SendLetterResponse>
    {
        /// <summary>
        /// Отправляемое письмо.
        /// </summary>
        private MailOutInfo email;

        /// <summary>
        /// Информация по отправителю.
        /// </summary>
        private ManagerInfo managerInfo;

        /// <summary>
        /// Авторизация к сервису отправки.
        /// </summary>
        private ApiAuthData apiAuthData;

        /// <summary>
        /// Номер обработки.
        /// </summary>
        private int index;

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="MailSendTask" />.
        /// </summary>
        /// <param name="email">Отправляемое письмо.</param>
        /// <param name="managerInfo">Инф-я об отправителе.</param>
        /// <param name="authData">Аутентификация.</param>
        /// <param name="sendFunction">Функция отправки.</param>
        /// <param name="index">Порядковый номер.</param>
        public MailSendTask(MailOutInfo email, ManagerInfo managerInfo, ApiAuthData authData, Func<SendLetterRequest, ApiAuthData, SendLetterResponse> sendFunction, int index)
        : base(
             () => Send(email, managerInfo, authData, sendFunction))
        {
            this.SetMailOut(email);
            this.SetManager(managerInfo);
            this.SetApiAuth(authData);
            this.SetIndex(index);
        }

        /// <summary>
        /// Получить отправляемое письмо.
        /// </summary>
        /// <returns>Письмо.</returns>
        public MailOutInfo GetMailOut() => this.email;

        /// <summary>
        /// Получить отправителя.
        /// </summary>
        /// <returns>Отправитель.</returns>
        public ManagerInfo GetManager() => this.managerInfo;

        /// <summary>
        /// Получить параметры авторизации.
        /// </summary>
        /// <returns>Параметры авторизации.</returns>
        public ApiAuthData GetApiAuth() => this.apiAuthData;

        /// <summary>
        /// Получить порядковый номер.
        /// </summary>
        /// <returns>Порядковый номер.</returns>
        public int GetIndex() => this.index;

        /// <summary>
        /// Задать отправляемое письмо.
        /// </summary>
        /// <param name="value">Письмо.</param>
        private void SetMailOut(MailOutInfo value) => this.email = value;

        /// <summary>
        /// Задать отправителя.
        /// </summary>
        /// <param name="value">Отправитель.</param>
        private void SetManager(ManagerInfo value) => this.managerInfo = value;

        /// <summary>
        /// Задать параметры авторизации.
        /// </summary>
        /// <param name="value">Параметры авторизации.</param>
        private void SetApiAuth(ApiAuthData value) => this.apiAuthData = value;

        /// <summary>
        /// Задать порядковый номер.
        /// </summary>
        /// <param name="value">Порядковый номер.</param>
        private void SetIndex(int value) => this.index = value;

        /// <summary>
        /// Метод отправки документа.
        /// </summary>
        /// <param name="email">Письмо.</param>
        /// <param name="managerInfo">Инф-я об отправителе.</param>
        /// <param name="apiAuthData">Информация об авторизации.</param>
        /// <param name="sendFunction">Функция отправки.</param>
        /// <returns>Результат отправки.</returns>
        private static SendLetterResponse Send(MailOutInfo email, ManagerInfo managerInfo, ApiAuthData apiAuthData, Func<SendLetterRequest, ApiAuthData, SendLetterResponse> sendFunction)
        {
            // A request-building or send exception faults this task, which the batch counts as an
            // error.
            SendLetterRequest sendLetterRequest = RpssRequestBuilder.BuildRequest(email, managerInfo);
            SendLetterResponse response = sendFunction(sendLetterRequest, apiAuthData);

            // Only a successful response writes the letter id, status and creation time back onto
            // the shared mail object; a failed one leaves it unchanged.
            if (response.IsOK)
            {
                email.RpssId = response.LetterId.ToString();
                email.RpssStatus = RpssMailStatus.WaitSendingApi;
                email.RpssCreateDate = DateTime.Now;
            }

            return response;
        }
    }
}
