/*
 * JSON model of a ticket: the document, sender and receiver abonents, two body variants each with
 * signatures keyed by string, and a list of signature requirements. The nested classes only carry
 * data; their mapping is fixed by the JsonProperty names, several of which are Cyrillic or contain
 * a space.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Concurrent;

namespace evrono.Models.JSON
{
    public class TicketModel
    {
        [JsonProperty("id_ticket")]
        public int IdTicket { get; set; }

        /// <summary>
        /// Unlike the string guid_ticket in the request models, this is a Guid, so a value that
        /// does not parse as a GUID makes deserialization throw.
        /// </summary>
        [JsonProperty("guid_ticket")]
        public Guid GuidTicket { get; set; }

        [JsonProperty("документ")]
        public string Document { get; set; }

        [JsonProperty("Отправитель")]
        public Abonent Sender { get; set; }

        [JsonProperty("Получатель")]
        public Abonent Receiver { get; set; }

        [JsonProperty("вариант")]
        public Variants Options { get; set; }

        [JsonProperty("требование_подписи")]
        public List<SignatureRequirement> SignatureRequirements { get; set; }
    }

    public class Abonent
    {
        [JsonProperty("id_abonent")]
        public int IdAbonent { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }
    }

    public class Variants
    {
        /// <summary>
        /// The key contains a space, which JSON allows without escaping; either variant object is
        /// null when its key is absent.
        /// </summary>
        [JsonProperty("Человеко читаемое")]
        public HumanReadable VariantHuman { get; set; }

        [JsonProperty("Машино читаемое")]
        public MachineReadable VariantMachine { get; set; }
    }

    public class HumanReadable
    {
        [JsonProperty("id_trbody")]
        public int IdTrbody { get; set; }

        [JsonProperty("code_ttrbody")]
        public string CodeTtrbody { get; set; }

        [JsonProperty("Body")]
        public string Body { get; set; }

        /// <summary>
        /// Keys are taken as they appear in the JSON object, and the dictionary is null, not empty,
        /// when the key is missing.
        /// </summary>
        [JsonProperty("подпись")]
        public Dictionary<string, TicketSignature> Signatures { get; set; }
    }

    /// <summary>
    /// Same shape as HumanReadable but a separate type, so a change made to one is not reflected in
    /// the other.
    /// </summary>
    public class MachineReadable
    {
        [JsonProperty("id_trbody")]
        public int IdTrbody { get; set; }

        [JsonProperty("code_ttrbody")]
        public string CodeTtrbody { get; set; }

        [JsonProperty("Body")]
        public string Body { get; set; }

        [JsonProperty("подпись")]
        public Dictionary<string, TicketSignature> Signatures { get; set; }
    }

    public class TicketSignature
    {
        [JsonProperty("подписано")]
        public string SignedAt { get; set; }

        [JsonProperty("зарегистрировано")]
        public string RegisteredAt { get; set; }

        [JsonProperty("code_tside")]
        public string CodeTside { get; set; }

        [JsonProperty("подписант")]
        public string Signer { get; set; }
    }

    public class SignatureRequirement
    {
        [JsonProperty("code_tside")]
        public string CodeTside { get; set; }

        [JsonProperty("сторона")]
        public string Side { get; set; }

        [JsonProperty("абонент")]
        public string AbonentName { get; set; }

        [JsonProperty("id_request")]
        public int IdRequest { get; set; }
    }
}
