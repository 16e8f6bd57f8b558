using System.Runtime.Serialization;

namespace OBVEVO.Analytics.Serialization
{
  /// <summary>
  /// The DataMember names do not match the property names. For example, Id reads the JSON key
  /// "title" and Ogrn reads "address". Renaming a key changes which value each property receives.
  /// </summary>
  [DataContract]
  public class MimelioContragentData
  {
    /// <summary>
    /// Идентификатор в базе данных Mimelio
    /// </summary>
    [DataMember(Name = "title")]
    public string Id { get; set; }


    /// <summary>
    /// ИНН
    /// </summary>
    [DataMember(Name = "stitle")]
    public string Inn { get; set; }

    /// <summary>
    /// ОГРН
    /// </summary>
    [DataMember(Name = "address")]
    public string Ogrn { get; set; }

    /// <summary>
    /// Название контрагента сформированное по естественным для человека правилам
    /// </summary>
    [DataMember(Name = "selected_name")]
    public string SelectedName { get; set; }
  }

  public class MimelioServerContragentResponse<T>
  {
    public bool status { get; set; }
    
    public T[] data { get; set; }
  }
}
