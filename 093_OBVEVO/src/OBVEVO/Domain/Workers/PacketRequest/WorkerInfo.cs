/*
 * Holds one worker's identity, position, address and inflected name forms, bound to JSON keys; it
 * is the element type of the workers list in WorkerPacketRequestInfo.
 */
namespace OBVEVO.Domain.Workers.PacketRequest
{
    using System;
    using Newtonsoft.Json;

    public class WorkerInfo
    {
        /// <summary>
        /// The key is workerId, not id; Guid is a value type, so Id is never null.
        /// </summary>
        [JsonProperty("workerId")]
        public Guid Id { get; set; }

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        [JsonProperty("position")]
        public string Position { get; set; }

        /// <summary>
        /// Genitive and dative forms arrive as ready strings; nothing here derives them from
        /// LastName, FirstName, MiddleName or Position.
        /// </summary>
        [JsonProperty("positionGenetive")]
        public string PositionGenetive { get; set; }

        [JsonProperty("fullNameGenetive")]
        public string FullNameGenetive { get; set; }

        [JsonProperty("fullNameDative")]
        public string FullNameDative { get; set; }

        [JsonProperty("address")]
        public string Address { get; set; }
    }
}
