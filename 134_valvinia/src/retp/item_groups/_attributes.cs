/*
 * Two attributes for enum fields. One carries a code and description pair, which GetEfrsbCode
 * reads. The other carries a GUID as text, which the group GetGuid extensions parse.
 */
using System;

namespace valvinia.retp.item_groups
{
    [AttributeUsage(AttributeTargets.Field)]
    public class CodeAndDescriptionAttribute : Attribute
    {
        public string
           Code { get; }
        public string
           Description { get; }

        public CodeAndDescriptionAttribute
        (
            string code,
            string description
        )
        {
            this.Code = code;
            this.Description = description;
        }
    }
    [AttributeUsage(AttributeTargets.Field)]
    public class EnumGuidAttribute : Attribute
    {
        public string Guid { get; }

        /// <summary>
        /// The text is stored unchecked, so a malformed value only fails when it is parsed.
        /// </summary>
        public EnumGuidAttribute(string guid)
        {
            Guid = guid;
        }
        public string GetGuid()
        {
            return Guid;
        }
    }
}
