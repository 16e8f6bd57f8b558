/*
 * Describes one outgoing request: its type, name, document name and content, organization,
 * predicate, mail-out number, and the persons and receivers it concerns. OrgInfo starts as an
 * empty OrganizationInfo, while PersonList and Receivers start null, so an absent key leaves those
 * arrays null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Counterparty.Receiver;
using System;

namespace OBVEVO.Domain.PacketRequest
{
    public class RequestInfo
    {
        [JsonProperty("type")]
        public string Type { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("documentName")]
        public string DocumentName { get; set; }

        [JsonProperty("document")]
        public string Document { get; set; }

        [JsonProperty("orgInfo")]
        public OrganizationInfo OrgInfo { get; set; } = new OrganizationInfo();

        [JsonProperty("predicate")]
        public string Predicate { get; set; }

        [JsonProperty("mailOutNumber")]
        public string MailOutNumber { get; set; }

        [JsonProperty("personList")]
        public PersonInfo[] PersonList { get; set; }

        [JsonProperty("receivers")]
        public ReceiverInfo[] Receivers { get; set; }
    }
}
