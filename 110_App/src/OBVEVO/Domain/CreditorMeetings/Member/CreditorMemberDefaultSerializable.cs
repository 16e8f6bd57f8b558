/*
 * A CreditorMember variant for the single SRO and Rosreestr slots. DefaultWriteObject gives a
 * fresh empty object, and CompareTo returns only 0 or -1, never 1.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    public class CreditorMemberDefaultSerializable : CreditorMember, IDefaultSerializable, IComparable
    {
        [JsonIgnore]
        public object DefaultWriteObject => new object();

        public int CompareTo(object obj)
        {
            var comp = obj as CreditorMemberDefaultSerializable;

            if (this.Equals(comp)) return 0;
            if (comp == null) return -1;

            // Two members that both lack an Id compare as 0, whatever their names are.
            if ((!comp.Id.HasValue) && (!Id.HasValue))
                return 0;

            if (comp.FullName != FullName || comp.ShortName != ShortName)
                return -1;

            return 0;
        }
    }
}
