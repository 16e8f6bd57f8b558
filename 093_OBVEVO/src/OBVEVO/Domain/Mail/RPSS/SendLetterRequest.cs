namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Данные для отправки письма в ЕПРОС.
  /// </summary>
  public class SendLetterRequest
  {
    /// <summary>
    /// Метаинформация по письму.
    /// </summary>
    public LetterMetaInfo Data { get; set; } = new LetterMetaInfo();

    /// <summary>
    /// Прикрепляемые документы.
    /// </summary>
    public LetterAttachment Attachment { get; set; } = new LetterAttachment();

    /// <summary>
    /// Электронная подпись запроса.
    /// </summary>
    public LetterAttachment Sign { get; set; } = new LetterAttachment();
  }
}
