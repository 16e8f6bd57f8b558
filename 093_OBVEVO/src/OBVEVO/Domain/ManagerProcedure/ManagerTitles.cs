using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerProcedure
{
  /// <summary>
  /// Информация по титулам контроллера.
  /// </summary>
  public class ManagerTitles
  {
    /// <summary>
    /// ManagerTitles.
    /// </summary>
    public ManagerTitles()
    {
    }

    /// <summary>
    /// Gets or sets ИменПадежКрат.
    /// </summary>
    [JsonProperty("ИменПадежКрат")]
    public string ИменПадежКрат { get; set; }

    /// <summary>
    /// Gets or sets ВинитПадежКрат.
    /// </summary>
    [JsonProperty("ВинитПадежКрат")]
    public string ВинитПадежКрат { get; set; }

    /// <summary>
    /// Gets or sets ДателПадежКрат.
    /// </summary>
    [JsonProperty("ДателПадежКрат")]
    public string ДателПадежКрат { get; set; }

    /// <summary>
    /// Gets or sets РодитПадежКрат.
    /// </summary>
    [JsonProperty("РодитПадежКрат")]
    public string РодитПадежКрат { get; set; }

    /// <summary>
    /// Gets or sets ТворПадежКрат.
    /// </summary>
    [JsonProperty("ТворПадежКрат")]
    public string ТворПадежКрат { get; set; }

    /// <summary>
    /// Gets or sets ИменПадеж.
    /// </summary>
    [JsonProperty("ИменПадеж")]
    public string ИменПадеж { get; set; }

    /// <summary>
    /// Gets or sets ВинитПадеж.
    /// </summary>
    [JsonProperty("ВинитПадеж")]
    public string ВинитПадеж { get; set; }

    /// <summary>
    /// Gets or sets ДателПадеж.
    /// </summary>
    [JsonProperty("ДателПадеж")]
    public string ДателПадеж { get; set; }

    /// <summary>
    /// Gets or sets РодитПадеж.
    /// </summary>
    [JsonProperty("РодитПадеж")]
    public string РодитПадеж { get; set; }

    /// <summary>
    /// Gets or sets ТворПадеж.
    /// </summary>
    [JsonProperty("ТворПадеж")]
    public string ТворПадеж { get; set; }

    /// <summary>
    /// Gets or sets ИменПадежБезИО.
    /// </summary>
    [JsonProperty("ИменПадежБезИО")]
    public string ИменПадежБезИО { get; set; }

    /// <summary>
    /// Gets or sets ВинитПадежБезИО.
    /// </summary>
    [JsonProperty("ВинитПадежБезИО")]
    public string ВинитПадежБезИО { get; set; }

    /// <summary>
    /// Gets or sets ДателПадежБезИО.
    /// </summary>
    [JsonProperty("ДателПадежБезИО")]
    public string ДателПадежБезИО { get; set; }

    /// <summary>
    /// Gets or sets РодитПадежБезИО.
    /// </summary>
    [JsonProperty("РодитПадежБезИО")]
    public string РодитПадежБезИО { get; set; }

    /// <summary>
    /// Gets or sets ТворПадежБезИО.
    /// </summary>
    [JsonProperty("ТворПадежБезИО")]
    public string ТворПадежБезИО { get; set; }
  }
}
