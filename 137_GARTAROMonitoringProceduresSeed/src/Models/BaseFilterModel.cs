/*
 * Holds filter and paging fields serialized under lowercase JSON names, and can refill the filter
 * fields from settings.
 */
using Newtonsoft.Json;
using System;

namespace GARTARO.MonitoringProcedures.Seed.Models
{
  public class BaseFilterModel
  {
    [JsonProperty("managerId")]
    public Guid? ManagerId { get; set; }

    [JsonProperty("procedureTypeId")]
    public Guid? ProcedureTypeId { get; set; }

    [JsonProperty("showProcedures")]
    public ProceduresCloseTypes ShowProcedures { get; set; }

    [JsonProperty("limit")]
    public int Limit { get; set; }

    [JsonProperty("offset")]
    public int Offset { get; set; }

    /// <summary>
    /// Overwrites only the three filter properties, leaving Limit and Offset, then returns this
    /// cast to T, which throws InvalidCastException if the object's runtime type is not T.
    /// </summary>
    public virtual T Merge<T>(IMonitoringProceduresSettings source) where T : BaseFilterModel
    {
      ManagerId = source.FilterByManagerId;
      ProcedureTypeId = source.FilterByProcedureTypeId;
      ShowProcedures = source.LoadProceduresByClosed;

      return (T)this;
    }
  }
}
