using System.Collections.Generic;

namespace OBVEVO.Domain.Mails
{
  /// <summary>
  /// Информация об электронном письме (шаблонное).
  /// </summary>
  public class EmailLetterModel
  {
    /// <summary>
    /// Номер контракта.
    /// </summary>
    public string ContractNumber { get; set; }

    /// <summary>
    /// Информация об арбитражном управляющем.
    /// </summary>
    public EmailPersonInfo Manager { get; set; }

    /// <summary>
    /// Информация о должнике.
    /// </summary>
    public EmailPersonInfo Debtor { get; set; }

    /// <summary>
    /// Тип письма.
    /// </summary>
    public string Type { get; set; }

    /// <summary>
    /// Информация об отправителе.
    /// </summary>
    public EmailCorrespondent From { get; set; }

    /// <summary>
    /// Информация о получателе.
    /// </summary>
    public EmailCorrespondent To { get; set; }

    /// <summary>
    /// Заголовок письма.
    /// </summary>
    public string Subject { get; set; }

    /// <summary>
    /// Тело письма в формате HTML.
    /// </summary>
    public string BodyHtml { get; set; }

    /// <summary>
    /// Тело письма в формате обычного текста.
    /// </summary>
    public string BodyText { get; set; }

    /// <summary>
    /// Вложения в письмо.
    /// </summary>
    public List<EmailAttachment> Attachments { get; set; }
  }
}
