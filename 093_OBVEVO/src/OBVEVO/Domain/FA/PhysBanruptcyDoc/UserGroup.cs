/*
 * Pairs a group ID with a display name, both set by the constructor.
 */
using System.Xml.Serialization;
using System.Xml.Schema;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    /// Категория должника
    /// </summary>
    public class UserGroup
    {
        public string GroupID { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// Neither argument is checked for null or empty.
        /// </summary>
        public UserGroup(string groupId, string name)
        {
            this.GroupID = groupId; this.Name = name;
        }
    }
}
