using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    /// <summary>
    /// Status is a set of independent flags rather than one value, so nothing here stops several
    /// being true at once; each absent key reads as false.
    /// </summary>
    public class MeetingStatus
    {

        /// <summary>
        ///Собрание не назначено
        /// </summary>
        [JsonProperty("собраниеНеНазначено")]
        public bool IsNotScheduled { get; set; }

	    /// <summary>
        /// Собрание назначено
        /// </summary>
        [JsonProperty("собраниеНазначено")]
        public bool IsScheduled {get; set;}

	    /// <summary>
        /// Уведомление отправлено(только для заочного собрания)
        /// </summary>
        [JsonProperty("уведомлениеОтправлено")]
        public bool IsNotifySended {get; set;}

	    /// <summary>
        /// Собрание не состоялось
        /// </summary>
        [JsonProperty("собраниеНеСостоялось")]
        public bool IsIncomplited {get; set;}

	    /// <summary>
        /// Собрание проведено
        /// </summary>
        [JsonProperty("собраниеПроведено")]
        public bool IsCompleted {get; set;}
    }
}
