
namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
  /// <summary>
  /// Текстовые значения очереди
  /// </summary>
  public enum CreditorsDemandRegistered_Queues
  {
    /// <summary>
    /// Unknown is the zero value, so an unset or defaulted field reads as Unknown.
    /// </summary>
    Unknown,
    FirstQueue,
    SecondQueue,
    ThirdQueue,
    FourthQueue,
    OutOfQueues,
    Other,
  }

  /// <summary>
  /// Порядок удовлетворения с учетом очереди
  /// </summary>
  public enum CreditorsDemandRegistered_PledgeSecurities
  {
    /// <summary>
    /// Unknown is the zero value and is the default when the pledge status is not given.
    /// </summary>
    Unknown,
    Secured, //Обеспеченные залогом имущества 
    Unsecured, //Без обеспечения залогом имущества
    PartiallySecured, //Частично обеспеченные залогом имущества // Обеспеченные залогом имущества в части
  }
}
