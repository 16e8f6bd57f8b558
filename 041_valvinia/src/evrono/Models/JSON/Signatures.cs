/*
 * Maps JSON with Cyrillic keys onto typed classes through Newtonsoft.Json property-name
 * attributes.
 */
using Newtonsoft.Json;

namespace evrono.Models.JSON;

public class Signatures
{
    /// <summary>
    /// Stays null when the incoming JSON lacks this key.
    /// </summary>
    [JsonProperty("Оператор ИС")] public IsOperator OperatorIs { get; set; }
}

public class IsOperator
{
    [JsonProperty("подписано")] public string SignedAt { get; set; }

    [JsonProperty("зарегистрировано")] public string RegisteredAt { get; set; }

    [JsonProperty("code_tside")] public string CodeTside { get; set; }
}
