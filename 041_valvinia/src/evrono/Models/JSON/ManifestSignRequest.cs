/*
 * JSON model of a manifest signing request: a type string, a ticket GUID kept as a string, and an
 * array of files, each given by its name and a SHA-256 value held as text.
 */
using Newtonsoft.Json;

using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Concurrent;

namespace evrono.Models.JSON
{
    public class ManifestSignRequest
    { 
        [JsonProperty("type")]
        public string Type { get; set; }
        
        [JsonProperty("guid_ticket")]
        public string GuidTicket { get; set; }
        
        [JsonProperty("files")]
        public AbiManifestFile[] Files { get; set; } 
    }

    public class AbiManifestFile
    {
        
        [JsonProperty("name")]
        public string Name { get; set; }
        
        [JsonProperty("sha256")]
        public string Sha256 { get; set; }
    }
}
