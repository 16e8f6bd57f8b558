/*
 * Holds a list of integer ids in a data contract whose only serialized member is that list.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class BatchRequest
    {
        public BatchRequest(List<int> lstIds)
        {
         // Stores the caller's list by reference, so later changes to that list show here.
         Ids = lstIds;
        }

        [DataMember]
        public List<int> Ids { get; set; }
    }
}
