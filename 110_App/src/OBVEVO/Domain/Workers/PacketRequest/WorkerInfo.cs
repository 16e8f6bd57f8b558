/*
 * Describes one worker for a packet request, bound to camelCase JSON keys. It carries the id, the
 * name parts, the position and address, and ready-made inflected forms of the position and full
 * name.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Workers.PacketRequest
{
    public class WorkerInfo
    {
        /// <summary>
        /// The Guid comes under the key "workerId", not "id".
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
