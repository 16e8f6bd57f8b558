/*
 * JSON model for one signing request as read or written with Newtonsoft.Json: identifiers, parties
 * with their INNs, a date kept as text, two bodies with their ids and two lists of
 * PackageSignature entries. Wire names come from the JsonProperty attributes, some of them
 * Cyrillic, so renaming a C# property leaves the JSON unchanged while editing an attribute changes
 * it.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Concurrent;

namespace evrono.Models.JSON
{
    public class SignRequestJson
    {
        /// <summary>
        /// The int fields get 0 when their key is absent in incoming JSON, so 0 cannot be told
        /// apart from a missing id.
        /// </summary>
        [JsonProperty("id_request")]
        public int IdRequest { get; set; }

        [JsonProperty("guid_ticket")]
        public string GuidTicket { get; set; }

        [JsonProperty("guid_postcard")]
        public string GuidPostcard { get; set; }

        [JsonProperty("code_tside")]
        public string CodeTside { get; set; }

        [JsonProperty("document")]
        public string Document { get; set; }

        [JsonProperty("correspondent")]
        public string Correspondent { get; set; }

        [JsonProperty("inn_correspondent")]
        public string InnCorrespondent { get; set; }

        [JsonProperty("signer")]
        public string Signer { get; set; }

        [JsonProperty("inn_signer")]
        public string InnSigner { get; set; }

        [JsonProperty("debtor")]
        public string Debtor { get; set; }

        /// <summary>
        /// Kept as a string, so no date format is checked during deserialization.
        /// </summary>
        [JsonProperty("date")]
        public string Date { get; set; }

        [JsonProperty("id_trbody_h")]
        public int IdTrbodyH { get; set; }

        [JsonProperty("body_h")]
        public string BodyH { get; set; }

        [JsonProperty("id_trbody_m")]
        public int IdTrbodyM { get; set; }

        [JsonProperty("body_m")]
        public string BodyM { get; set; }

        [JsonProperty("id_ticket")]
        public int IdTicket { get; set; }

        /// <summary>
        /// Both lists stay null, not empty, when their key is missing from the JSON.
        /// </summary>
        [JsonProperty("signatures_h")]
        public List<PackageSignature> SignaturesH { get; set; }

        [JsonProperty("signatures_m")]
        public List<PackageSignature> SignaturesM { get; set; }
    }

    public class PackageSignature
    {
        [JsonProperty("code_tside")]
        public string CodeTside { get; set; }

        [JsonProperty("сторона")]
        public string Side { get; set; }

        [JsonProperty("подписано")]
        public string SignedAt { get; set; }

        [JsonProperty("зарегистрировано")]
        public string RegisteredAt { get; set; }

        [JsonProperty("подписант")]
        public string Signer { get; set; }

        [JsonProperty("body")]
        public string Body { get; set; }
    }
}
