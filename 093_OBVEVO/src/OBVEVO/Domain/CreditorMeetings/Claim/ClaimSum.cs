using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Claim
{
    // Требования учитываемые при голосовании
    public class ClaimSum
    {
        /// <summary>
        /// Залоговая сумма
        /// </summary>
        [JsonProperty(PropertyName = "залоговаяСумма")]
        public decimal? Deposit { set; get; }

        /// <summary>
        /// Незалоговая сумма
        /// </summary>
        [JsonProperty(PropertyName = "неЗалоговаяСумма")]
        public decimal? NotDeposit { set; get; }
        /// <summary>
        /// Признак, голосуют ли не все требования (для одного чел. кворума)
        /// </summary>
        [JsonProperty(PropertyName = "голосуютНеВсеТребования")]
        public bool NotAllVote { set; get; }
    }
}
