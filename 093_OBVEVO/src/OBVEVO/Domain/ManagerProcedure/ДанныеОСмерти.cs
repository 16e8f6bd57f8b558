using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerProcedure
{
  /// <summary>
  /// Справочник #31.4
  /// </summary>
  public class ДанныеОСмерти
  {
    /// <summary>
    /// ДанныеОСмерти.
    /// </summary>
    public ДанныеОСмерти()
    {
    }

    /// <summary>
    /// Gets or sets ТипДокументаОПримененииПравил.
    /// </summary>
    [JsonProperty("типДокументаОПримененииПравил")]
    public FoundationInfo ТипДокументаОПримененииПравил { get; set; }

    /// <summary>
    /// Gets or sets ДатаОснования.
    /// </summary>
    [JsonProperty("датаОснования")]
    public object ДатаОснования { get; set; }

    /// <summary>
    /// Gets or sets ДатаРезолютивнойЧасти.
    /// </summary>
    [JsonProperty("датаРезолютивнойЧасти")]
    public object ДатаРезолютивнойЧасти { get; set; }
  }
}
