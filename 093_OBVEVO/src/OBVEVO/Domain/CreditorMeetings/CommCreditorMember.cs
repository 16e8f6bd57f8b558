/*
 * Holds one participant of a creditors' meeting as a Json.NET-mapped record: names, creditor name,
 * address, passport data, and flags for voting, registration and selection. Every property simply
 * reads or writes its backing field. Each JsonProperty attribute fixes the Cyrillic JSON key, so
 * renaming a C# property does not change the wire format. Nothing here validates values or links
 * one field to another.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class CommCreditorMember
    {
        /// <summary>
        /// A new Guid is generated for each instance, so an object built in code, or read from JSON
        /// without an "id" key, still gets its own identifier. An "id" value in the JSON replaces
        /// it through the setter.
        /// </summary>
        private Guid m_Id = Guid.NewGuid();
        [JsonProperty("id")]
        public Guid Id
        {
            get { return m_Id; }
            set { m_Id = value; }
        }

        /// <summary>
        /// String fields start as empty rather than null, so a missing JSON key leaves an empty
        /// string. The setters do not reject null.
        /// </summary>
        private string m_FullName = String.Empty;
        [JsonProperty("наименованиеУчастника")]
        public String FullName
        {
            get { return m_FullName; }
            set { m_FullName = value; }
        }

        private string m_LastName = String.Empty;
        [JsonProperty("участникФамилия")]
        public String LastName
        {
            get { return m_LastName; }
            set { m_LastName = value; }
        }

        private string m_FirstName = String.Empty;
        [JsonProperty("участникИмя")]
        public String FirstName
        {
            get { return m_FirstName; }
            set { m_FirstName = value; }
        }

        private string m_MiddleName = String.Empty;
        [JsonProperty("участникОтчество")]
        public String MiddleName
        {
            get { return m_MiddleName; }
            set { m_MiddleName = value; }
        }

        private string m_CreditorName = String.Empty;
        [JsonProperty("наименованиеКредитора")]
        public String CreditorName
        {
            get { return m_CreditorName; }
            set { m_CreditorName = value; }
        }

        /// <summary>
        /// Address and Passport are created up front, so a fresh object can be walked without null
        /// checks. Assigning null through the setter removes that guarantee.
        /// </summary>
        private MemberAddress m_Address = new MemberAddress();
        [JsonProperty("адрес")]
        public MemberAddress Address
        {
            get { return m_Address; }
            set { m_Address = value; }
        }

        private Boolean m_CanVote = false;
        [JsonProperty("правоГолоса")]
        public Boolean CanVote
        {
            get { return m_CanVote; }
            set { m_CanVote = value; }
        }

        private string m_Status = string.Empty;
        [JsonProperty("статус")]
        public String Status
        {
            get { return m_Status; }
            set { m_Status = value; }
        }

        private Boolean m_IsRegistred = false;
        [JsonProperty("зарегистрирован")]
        public Boolean IsRegistred
        {
            get { return m_IsRegistred; }
            set { m_IsRegistred = value; }
        }

        private Boolean m_IsChecked = false;
        [JsonProperty("выбран")]
        public Boolean IsChecked
        {
            get { return m_IsChecked; }
            set { m_IsChecked = value; }
        }

        private MemberPassport m_Passport = new MemberPassport();
        [JsonProperty("паспортныеДанные")]
        public MemberPassport Passport
        {
            get { return m_Passport; }
            set { m_Passport = value; }
        }
        
    }
}
