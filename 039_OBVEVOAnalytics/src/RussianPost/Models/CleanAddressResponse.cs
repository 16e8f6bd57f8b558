/*
 * Result of address cleaning: the input id and original-address come back with the address split
 * into parts such as region, place, street, house, room and index, plus quality-code and
 * validation-code strings. Every member is a string, so numeric-looking parts keep their text
 * exactly as received.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class CleanAddressResponse
    {
        [DataMember(Name = "address-type")] public string address_type { get; set; }

        [DataMember(Name = "area")] public string area { get; set; }

        [DataMember(Name = "building")] public string building { get; set; }

        [DataMember(Name = "corpus")] public string corpus { get; set; }

        [DataMember(Name = "hotel")] public string hotel { get; set; }

        [DataMember(Name = "house")] public string house { get; set; }

        /// <summary>
        /// Shares the id key with CleanAddressRequest, so each result can be matched to the request
        /// that carried the same id.
        /// </summary>
        [DataMember(Name = "id")] public string id { get; set; }

        /// <summary>
        /// A string here, while ShipmentRequest.index_to is an int, so copying this value into a
        /// shipment needs a parse.
        /// </summary>
        [DataMember(Name = "index")] public string index { get; set; }

        [DataMember(Name = "letter")] public string letter { get; set; }

        [DataMember(Name = "location")] public string location { get; set; }

        [DataMember(Name = "num-address-type")]
        public string num_address_type { get; set; }

        [DataMember(Name = "original-address")]
        public string original_address { get; set; }

        [DataMember(Name = "place")] public string place { get; set; }

        [DataMember(Name = "quality-code")] public string quality_code { get; set; }

        [DataMember(Name = "region")] public string region { get; set; }

        [DataMember(Name = "room")] public string room { get; set; }

        [DataMember(Name = "slash")] public string slash { get; set; }

        [DataMember(Name = "street")] public string street { get; set; }

        [DataMember(Name = "office")] public string office { get; set; }

        [DataMember(Name = "validation-code")] public string validation_code { get; set; }
    }
}
