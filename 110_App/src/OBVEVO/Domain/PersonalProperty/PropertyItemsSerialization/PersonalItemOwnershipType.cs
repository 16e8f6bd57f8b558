/*
 * Each Description holds its member's numeric value as text, from EMPTY's -1 through JOINT's 2.
 */
using System.ComponentModel;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    public enum PersonalItemOwnershipType
    {
        [Description("-1")]
        EMPTY = -1,

        [Description("0")]
        INDIVIDUAL,

        [Description("1")]
        SHARE,

        [Description("2")]
        JOINT
    }
}
