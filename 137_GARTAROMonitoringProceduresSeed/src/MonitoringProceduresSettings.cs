/*
 * Declares the read-only settings that filters merge from, and short-backed enums for the
 * closed-state filter and edition.
 */
using System;

namespace GARTARO.MonitoringProcedures.Seed
{
  public interface IMonitoringProceduresSettings
  {
    Guid? FilterByManagerId { get; } 
    Guid? FilterByProcedureTypeId { get; }
    ProceduresCloseTypes LoadProceduresByClosed { get; }
    GartaroEditions GartaroEdition { get; }
  }

  public enum ProceduresCloseTypes : short
  {
    /// <summary>
    /// All is value zero, so a new BaseFilterModel defaults to it.
    /// </summary>
    All,
    OnlyOpen,
    OnlyClosed
  }

  public enum GartaroEditions : short
  {
    Lite,
    Pro,
    Enterprise
  }
}
