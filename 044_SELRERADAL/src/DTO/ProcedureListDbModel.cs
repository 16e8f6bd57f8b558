/*
 * Holds one ProcedureList row keyed by procedure_id, the value
 * ManagerProcedureDbModel.ProcedureTypeId refers to. It also carries three strings: name,
 * readablename and shortname.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("ProcedureList")]
    public class ProcedureListDbModel
    {
        [MapToField("procedure_id")]
        [TableKey]
        public Guid ProcedureTypeId { get; set; }

        [MapToField("name")]
        public string Name { get; set; }

        [MapToField("readablename")]
        public string ReadableName { get; set; }

        [MapToField("shortname")]
        public string ShortName { get; set; }
    }
}
