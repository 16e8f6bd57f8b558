/*
 * A flat set of twelve string fields with no logic, mapped by Newtonsoft.Json attributes to
 * camelCase JSON keys, so the object is serialized and deserialized purely through these
 * properties.
 */
using Newtonsoft.Json;

namespace HeaderPreviewSerialization;

public class HeaderModel {
    /// <summary>
    /// The JsonProperty string, not the C# name, sets the JSON key, so renaming a property keeps
    /// the wire format but editing a string breaks existing JSON.
    /// </summary>
    [JsonProperty("role")]
    public string Role { get; set; }
    [JsonProperty("address")]
    public string Address { get; set; }
    [JsonProperty("phone")]
    public string Phone { get; set; }
    [JsonProperty("fax")]
    public string Fax { get; set; }
    [JsonProperty("email")]
    public string Email { get; set; }
    [JsonProperty("headerId")]
    public string HeaderId { get; set; }
    [JsonProperty("debtorName")]
    public string DebtorName { get; set; }
    [JsonProperty("managerName")]
    public string ManagerName { get; set; }
    [JsonProperty("memberOf")]
    public string MemberOf { get; set; }
    [JsonProperty("debtorInn")]
    public string DebtorInn { get; set; }
    [JsonProperty("debtorKpp")]
    public string DebtorKpp { get; set; }
    [JsonProperty("debtorAddress")]
    public string DebtorAddress { get; set; }
}
