using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    /// <summary>
    /// Участник собрания с правами на голосование.
    /// </summary>
    public class VoteMember: NotifyMember
    {
        [JsonProperty(PropertyName = "правоГолоса")]
        public bool CanVote { set; get; }
        [JsonProperty(PropertyName = "зарегистрирован")]
        public bool IsRegistred { set; get; }
        [JsonProperty(PropertyName = "физЛицо")]
        public bool IsPerson { set; get; }

        /// <summary>
        /// Each new VoteMember starts as a natural person; a payload without физЛицо keeps this
        /// true rather than the bool default.
        /// </summary>
        public VoteMember()
        {
            IsPerson = true;
        }
    }
}
