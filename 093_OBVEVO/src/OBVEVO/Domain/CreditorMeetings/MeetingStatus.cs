/*
 * Describes a meeting's stage as five separate boolean flags bound to Russian JSON keys; each is
 * set on its own, so the class does not stop several being true at once.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class MeetingStatus
    {
        [JsonProperty("собраниеНеНазначено")]
        public bool IsNotScheduled { get; set; }
        [JsonProperty("собраниеНазначено")]
        public bool IsScheduled { get; set; }
        [JsonProperty("уведомлениеОтправлено")]
        public bool IsNotifySended { get; set; }
        [JsonProperty("собраниеНеСостоялось")]
        public bool IsIncomplited { get; set; }
        [JsonProperty("собраниеПроведено")]
        public bool IsCompleted { get; set; }
    }
}
