/*
 * Pairs a nullable type_id with a name. ContactDbModel.TypeId carries the same nullable column.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("ContactType")]
    public class ContactTypeDbModel
    {
        [MapToField("type_id")]
        public Guid? TypeId { get; set; }

        [MapToField("name")]
        public string Name { get; set; }
    }
}
