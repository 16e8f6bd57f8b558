/*
 * Describes the accounts open to a mass payment. MassPaymentAccountModel bundles a list of account
 * groups and a list of single accounts, each serialized under fixed camelCase JSON keys, and each
 * group carries a name, id, sum and a type from the nested enum.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassPayment
{
    public class MassPaymentAccountGroupInfo
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("id")] 
        public Guid Id { get; set; }

        [JsonProperty("sum")] 
        public decimal Sum { get; set; }

        [JsonProperty("groupType")]
        public MassPaymentAccountGroupType GroupType { get; set; }

        /// <summary>
        /// Nested inside the group class, so outside code names it
        /// MassPaymentAccountGroupInfo.MassPaymentAccountGroupType; Json.NET writes it as its
        /// number unless a string enum converter is configured.
        /// </summary>
        public enum MassPaymentAccountGroupType
        {
            /// <summary>
            /// Zero is the value a group keeps when groupType is absent from the incoming JSON.
            /// </summary>
            None = 0,
            Main = 1,
            CashRegister = 2
        }
    }

    public class MassPaymentAccountModel
    {
        [JsonProperty("accountGroups")]
        public List<MassPaymentAccountGroupInfo> AccountGroups { get; set; }

        [JsonProperty("accounts")]
        public List<MassPaymentAccountInfo> Accounts { get; set; }  
    }
}
