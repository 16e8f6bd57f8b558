using System;
using Newtonsoft.Json;


namespace OBVEVO.Domain.MassPayment
{
    /// <summary>
    /// Информация о группе счетов в мест.погашениях
    /// </summary>
    public class MassPaymentAccountGroupInfo
    {
        /// <summary>
        /// Наименование
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Id группы 
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }

        /// <summary>
        /// Сумма по группе 
        /// </summary>
        [JsonProperty("sum")]
        public decimal Sum { get; set; }

        /// <summary>
        /// Тип группы 
        /// </summary>
        [JsonProperty("groupType")]
        public MassPaymentAccountGroupType GroupType { get; set; }

        /// <summary>
        /// Nested in the group class, so outside code refers to it as
        /// MassPaymentAccountGroupInfo.MassPaymentAccountGroupType. Main and CashRegister take the
        /// implicit values 1 and 2, and a group whose type is unset deserializes as None.
        /// </summary>
        public enum MassPaymentAccountGroupType
        {
            /// <summary>
            /// Неопределенная
            /// </summary>
            None = 0,
            /// <summary>
            /// Основная группа
            /// </summary>
            Main,
            /// <summary>
            /// Счет в кассу
            /// </summary>
            CashRegister
        }
    }
}
