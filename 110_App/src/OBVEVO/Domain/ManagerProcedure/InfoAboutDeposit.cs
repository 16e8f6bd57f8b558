/*
 * Deposit state read from Russian-keyed JSON: amount transferred, whether and how much was
 * received and when, and completion flags. Amounts are double, so fractional sums carry binary
 * rounding; ReciveDate is a non-nullable DateTime, so a missing key leaves DateTime.MinValue.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    [Serializable]
    public class InfoAboutDeposit
    {
        [JsonProperty("наДепозитПеречислено")]
        public double TransferredToDeposit { get; set; }

        [JsonProperty("перечислятьВПользуАУ")]
        public bool TransferInFavorOfAU { get; set; }

        [JsonProperty("получили")]
        public bool IsReceived { get; set; }

        [JsonProperty("получилиСумма")]
        public double ReceivedSum { get; set; }

        [JsonProperty("получилиДата")]
        public DateTime ReciveDate { get; set; }

        [JsonProperty("мероприятияПоДепозитуЗавершены")]
        public bool IsDepositActionsFinished { get; set; }



    }
}
