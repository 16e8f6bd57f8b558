/*
 * Carries a member's passport details as five strings mapped to Cyrillic JSON keys, and is nested
 * inside a creditor member record. Every field defaults to empty and accepts any text.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class MemberPassport
    {
        private string m_Serial = string.Empty;

        [JsonProperty("серия")]
        public string Serial
        {
            get { return m_Serial; }
            set { m_Serial = value; }
        }

        private string m_Number = string.Empty;
        
        [JsonProperty("номер")]
        public string Number
        {
            get { return m_Number; }
            set { m_Number = value; }
        }

        private string m_GivenBy = string.Empty;

        [JsonProperty("выдан")]
        public string GivenBy
        {
            get { return m_GivenBy; }
            set { m_GivenBy = value; }
        }

        /// <summary>
        /// The issue date is a string, so nothing here parses or validates it. Its format is
        /// whatever the sender supplies.
        /// </summary>
        private string m_GivenDate = string.Empty;

        [JsonProperty("дата")]
        public string GivenDate
        {
            get { return m_GivenDate; }
            set { m_GivenDate = value; }
        }

        private string m_GivenCode = string.Empty;

        [JsonProperty("кодПодразделения")]
        public string GivenCode
        {
            get { return m_GivenCode; }
            set { m_GivenCode = value; }
        }

    }
}
