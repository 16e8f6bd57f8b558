/*
 * Carries one procedure type's Guid and its name.
 */
using System;

namespace GARTARO.MonitoringProcedures.Main.DataModels
{
    public class DataProcedureTypeInfo
    {
        public Guid ProcedureTypeId { get; set; }
        public string Name { get; set; }
    }
}
