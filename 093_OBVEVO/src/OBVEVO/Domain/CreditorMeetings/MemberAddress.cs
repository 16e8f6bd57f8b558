/*
 * Describes a member's postal address for JSON exchange, both split into parts and as one
 * free-text string. Subject, Area, City and Street are AddressField objects created eagerly, so
 * they are non-null on a new instance. The other parts are strings that default to empty. Nothing
 * builds AddressString from the parts or checks that the two agree, so callers must keep them
 * consistent.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class MemberAddress
    {
        /// <summary>
        /// The postal index is kept as a string, so it is stored exactly as supplied, leading zeros
        /// included, and its format is not checked.
        /// </summary>
        private string m_Index = string.Empty;
        
        [JsonProperty("индекс")]
        public string Index
        {
            get { return m_Index; }
            set { m_Index = value; }
        }

        private AddressField m_Subject = new AddressField();

        [JsonProperty("субъект")]
        public AddressField Subject
        {
            get { return m_Subject; }
            set { m_Subject = value; }
        }

        private AddressField m_Area = new AddressField();

        [JsonProperty("район")]
        public AddressField Area
        {
            get { return m_Area; }
            set { m_Area = value; }
        }

        private AddressField m_City = new AddressField();

        [JsonProperty("город")]
        public AddressField City
        {
            get { return m_City; }
            set { m_City = value; }
        }

        private AddressField m_Street = new AddressField();

        [JsonProperty("улица")]
        public AddressField Street
        {
            get { return m_Street; }
            set { m_Street = value; }
        }

        private string m_House = string.Empty;

        [JsonProperty("дом")]
        public string House
        {
            get { return m_House; }
            set { m_House = value; }
        }

        private string m_Building = string.Empty;

        [JsonProperty("корпус")]
        public string Building
        {
            get { return m_Building; }
            set { m_Building = value; }
        }

        private string m_Housing = string.Empty;

        [JsonProperty("квартира")]
        public string Housing
        {
            get { return m_Housing; }
            set { m_Housing = value; }
        }

        private string m_AddressString = string.Empty;

        [JsonProperty("полныйАдрес")]
        public string AddressString
        {
            get { return m_AddressString; }
            set { m_AddressString = value; }
        }
    }
}
