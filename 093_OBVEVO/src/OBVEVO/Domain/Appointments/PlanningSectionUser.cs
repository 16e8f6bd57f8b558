using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Appointments
{
    /// <summary>
    /// Пользователь отдела планирования.
    /// </summary>
    public class PlanningSectionUser
    {
        /// <summary>
        /// Идентификатор пользователя
        /// </summary>
        [JsonProperty("Id")]
        public Guid Id { get; set; }

        /// <summary>
        /// ФИО пользователя
        /// </summary>
        [JsonProperty("FullName")]
        public string FullName { get; set; }

        /// <summary>
        /// Логин пользователя.
        /// </summary>
        [JsonProperty("Login")]
        public string Login { get; set; }

        /// <summary>
        /// Обязательно инициализируем необходимые поля.
        /// </summary>
        public PlanningSectionUser()
        {
            // Empty values instead of nulls let serialized output and callers see strings, never
            // null, for a new user, until something assigns null.
            Id = Guid.Empty;
            FullName = string.Empty;
            Login = string.Empty;
        }
    }
}
