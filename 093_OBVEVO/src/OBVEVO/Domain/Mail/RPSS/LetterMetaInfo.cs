namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Метаинформация по отправляемому письму.
  /// </summary>
  public class LetterMetaInfo
  {
    /// <summary>
    /// Реквизиты письма.
    /// </summary>
    public LetterRequisites Requisites { get; set; } = new LetterRequisites();

    /// <summary>
    /// Данные отправителя.
    /// </summary>
    public LetterContact From { get; set; } = new LetterContact();

    /// <summary>
    /// Данные получателя.
    /// </summary>
    public LetterContact To { get; set; } = new LetterContact();
  }
}
