/*
 * Attribute-mapped row tying a debtor to a manager, a procedure and a manproc id, with the closed
 * column read as a bool.
 */
using System;


namespace DataAccess2
{
    class DebtorProcedure
    {
        /// <summary>
        /// Column and property both use the spelling deptor, so renaming one must keep the mapping
        /// string unchanged.
        /// </summary>
        [GARTARO.DBHelpers.MapToFieldAttribute("deptor_id")]
public System.Guid DeptorId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("manager_id")]
public System.Guid ManagerId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("procedure_id")]
public System.Guid ProcedureId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("manproc_id")]
public System.Guid ManprocId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("closed")]
public bool IsClosed { get; set; }
    }
}
