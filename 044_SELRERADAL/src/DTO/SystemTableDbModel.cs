/*
 * Key and Value string pair for SystemTable, with both properties virtual and no table key marked.
 */
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("SystemTable")]
    public class SystemTableDbModel
    {
        [MapToField("Key")]
        public virtual string Key { get; set; }

        [MapToField("Value")]
        public virtual string Value { get; set; }
    }
}
