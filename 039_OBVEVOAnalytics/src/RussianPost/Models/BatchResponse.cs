/*
 * Data contract for a batch reply, mapping the wire keys batches, errors and result-ids onto three
 * lists.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class BatchResponse
    {
        [DataMember(Name = "batches")] public List<Batch> batches { get; set; }

        [DataMember(Name = "errors")] public List<ErrorsBatch> errors { get; set; }

        [DataMember(Name = "result-ids")] public List<string> result_ids { get; set; }
    }
}
