/*
 * Holds one AccountCategory row: a Guid id plus name and type strings. Each property is virtual,
 * so subclasses can override it.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("AccountCategory")]
    public class CategoryDbModel
    {
        [MapToField("category_id")]
        public virtual Guid CategoryId { get; set; }

        [MapToField("category_name")]
        public virtual string Name { get; set; }

        [MapToField("category_type")]
        public virtual string Type { get; set; }
    }
}
