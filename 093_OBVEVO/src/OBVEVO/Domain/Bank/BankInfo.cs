/*
 * Carries a bank's registration and contact details as strings mapped to lower-case JSON keys by
 * Newtonsoft.Json, and reports through IsEmpty whether the bank is identified at all.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Bank
{
  /// <summary>Информация о банке</summary>
  public class BankInfo
  {
    /// <summary>Идентификатор контакта</summary>
    [JsonProperty("bankContactId")]
    public string ContactId { get; set; }

    /// <summary>Наименование</summary>
    [JsonProperty("bankName")]
    public string Name { get; set; }

    /// <summary>ИНН</summary>
    [JsonProperty("inn")]
    public string INN { get; set; }

    /// <summary>ОГРН</summary>
    [JsonProperty("ogrn")]
    public string OGRN { get; set; }

    /// <summary>КПП</summary>
    [JsonProperty("kpp")]
    public string KPP { get; set; }

    /// <summary>БИК</summary>
    [JsonProperty("bik")]
    public string BIK { get; set; }

    /// <summary>Корреспондентский счет</summary>
    [JsonProperty("korrschet")]
    public string CorrespodentAccount { get; set; }

    /// <summary>Юридический адрес</summary>
    [JsonProperty("address")]
    public string Address { get; set; }
    
    /// <summary>Фактический адрес</summary>
    [JsonProperty("addressf")]
    public string Addressf { get; set; }

    /// <summary>Руководитель</summary>
    [JsonProperty("director")]
    public string Director { get; set; }

    /// <summary>Возвращает признак пустого объекта</summary>
    public bool IsEmpty
    {
      get
      {
        // Only ContactId and Name count here: an object with INN, BIK or any other field set, but
        // with both of these null or empty, is still reported as empty, while either one alone
        // makes it non-empty.
        if (!string.IsNullOrEmpty(ContactId) || !string.IsNullOrEmpty(Name))
          return false;
        return true;
      }
    }
  }
}
