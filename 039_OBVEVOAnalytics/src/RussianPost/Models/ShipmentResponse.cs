/*
 * Shipment creation reply that holds a list of errors and a list of result-ids, both starting
 * empty rather than null on a newly constructed instance.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class ShipmentResponse
    {
        [DataMember(Name = "errors")] public List<errors> ErrorList { get; set; } = new List<errors>();

        [DataMember(Name = "result-ids")] public List<string> ResultIdList { get; set; } = new List<string>();
    }
}
