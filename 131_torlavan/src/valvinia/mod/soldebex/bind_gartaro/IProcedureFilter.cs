/*
 * Defines filter settings for loading procedures: an optional manager id, an optional procedure
 * type id and a setting that selects open or closed procedures.
 */
using System;

namespace valvinia.mod.soldebex.bind_gartaro
{
    /// <summary>
    /// Backed by short, and 0 is All, so default(ProceduresCloseTypes) selects All.
    /// </summary>
    public enum ProceduresCloseTypes : short
    {
        All = 0,
        OnlyOpen = 1,
        OnlyClosed = 2
    }

    public interface IProcedureFilter
    {
        Guid? FilterByManagerId { get; set; }
        Guid? FilterByProcedureTypeId { get; set; }
        ProceduresCloseTypes LoadProceduresByClosed { get; set; }
    }
}
