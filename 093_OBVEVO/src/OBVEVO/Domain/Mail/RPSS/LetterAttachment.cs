namespace OBVEVO.Domain.Mail.RPSS
{
  /// <summary>
  /// Вложение к письму.
  /// </summary>
  public class LetterAttachment
  {
    /// <summary>
    /// Название файла (не полное имя!).
    /// </summary>
    public string FileName { get; set; }

    /// <summary>
    /// Содержимое.
    /// </summary>
    public byte[] Content { get; set; }
  }
}
