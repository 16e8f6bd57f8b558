namespace OBVEVO.Domain.Mails
{
  /// <summary>
  /// Вложение к письму.
  /// </summary>
  public class EmailAttachment
  {
    /// <summary>
    /// Имя файла.
    /// </summary>
    public string FileName { get; set; }

    /// <summary>
    /// Содержимое файла.
    /// </summary>
    public byte[] Content { get; set; }
  }
}
