namespace GARTARO.Data.CS.Managers.RPAuthData
{
    using Newtonsoft.Json;
    using OBVEVO.Domain.Manager;

    public class FormRPAuthDataModel : ManagerRPAuthData
    {
        /// <summary>
        ///     Упрощённый режим - только "Токен сервиса \"Отправка\"".
        /// </summary>
        [JsonProperty("isShortMode")]
        public bool IsShortMode { get; set; }

        /// <summary>
        ///     Кнопка для быстрого перехода в сервис "Отправка"
        /// </summary>
        [JsonProperty("isShowDocButton")]
        public bool IsShowDocButton
        {
            get
            {
                return isShowDocButton;
            }
            set
            {
                isShowDocButton = value;
            }
        }
        private bool isShowDocButton = true;
    }
}
