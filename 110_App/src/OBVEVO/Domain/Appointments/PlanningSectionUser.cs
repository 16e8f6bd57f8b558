using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Appointments
{
    /// <summary>
    /// Сотрудник планового отдела
    /// </summary>
    public class PlanningSectionUser
    {
        /// <summary>
        /// Идентификатор сотрудника
        /// </summary>
        [JsonProperty("Id")]
        public Guid Id { get; set; }

        /// <summary>
        /// ФИО сотрудника
        /// </summary>
        [JsonProperty("FullName")]
        public string FullName { get; set; }

        /// <summary>
        /// Логин сотрудника
        /// </summary>
        [JsonProperty("Login")]
        public string Login { get; set; }

        /// <summary>
        /// Empty strings rather than nulls, so bindings and serialized output never see null text.
        /// </summary>
        public PlanningSectionUser()
        {
            Id = Guid.Empty;
            FullName = string.Empty;
            Login = string.Empty;
        }
    }
}
