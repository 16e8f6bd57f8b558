/*
 * Bundles the three grid row lists with two flags; JsonProperty attributes pin camelCase JSON
 * names, so renaming a C# property leaves the JSON keys unchanged.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace GARTARO.Subsidiary.Forms.Models
{
    class SubsidiaryContent
    {
      /// <summary>
      /// Anything reading this JSON depends on these key names, so changing one changes that
      /// contract.
      /// </summary>
      [JsonProperty(PropertyName = "controlPersons")]
      public IEnumerable<GridControlPerson> ControlPersons { get; set; }

      [JsonProperty(PropertyName = "violations")]
      public IEnumerable<GridViolation> Violations { get; set; }

      [JsonProperty(PropertyName = "prosecutions")]
      public IEnumerable<GridProsecution> Prosecutions { get; set; }

      [JsonProperty(PropertyName = "hasPacketRequest")]
      public bool HasPacketRequest { get; set; }

      [JsonProperty(PropertyName = "canDownloadControlPersonDocument")]
      public bool CanDownloadControlPersonDocument { get; set; }
  }
}
