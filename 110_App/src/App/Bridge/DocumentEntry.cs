/*
 * One document kind offered for scans: display text, a type key and a document name, serialized
 * under lowercase JSON property names.
 */
using Newtonsoft.Json;

namespace App.Bridge;

internal class DocumentEntry
{
  private string text;
  private string type;
  private string documentName;

  [JsonProperty("text")]
  public string Text
  {
    get => this.text;
    set => this.text = value;
  }

  [JsonProperty("type")]
  public string Type
  {
    get => this.type;
    set => this.type = value;
  }

  [JsonProperty("documentName")]
  public string DocumentName
  {
    get => this.documentName;
    set => this.documentName = value;
  }
}
