using System.Runtime.Serialization;

namespace OBVEVO.Analytics.Serialization
{
  [DataContract]
  public class MimelioContragentData
  {
    /// <summary>
    /// Идентификатор в базе данных Mimelio
    /// </summary>
    [DataMember(Name = "id")]
    public string Id { get; set; }


    /// <summary>
    /// ИНН
    /// </summary>
    [DataMember(Name = "inn")]
    public string Inn { get; set; }

    /// <summary>
    /// ОГРН
    /// </summary>
    [DataMember(Name = "ogrn")]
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
