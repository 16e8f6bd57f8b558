using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerProcedure
{
  /// <summary>
  /// Данные по реестру ЮЛ.
  /// </summary>
  public class ДанныеОРосреестре
  {
    /// <summary>
    /// ДанныеОРосреестре.
    /// </summary>
    public ДанныеОРосреестре()
    {
    }

    /// <summary>
    /// Gets or sets FullName.
    /// </summary>
    [JsonProperty("fullName")]
    public string FullName { get; set; }

    /// <summary>
    /// Gets or sets ShortName.
    /// </summary>
    [JsonProperty("shortName")]
    public string ShortName { get; set; }

    /// <summary>
    /// Gets or sets Address.
    /// </summary>
    [JsonProperty("address")]
    public string Address { get; set; }
  }
}
