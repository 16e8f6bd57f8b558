/*
 * Turns an EmailLetterModel into the service's На_отправку send task. Sender and recipient become
 * Correspondent objects, and attachments are copied into the service's Attachment type. The letter
 * is then placed in a task that also carries the contract number, manager, debtor and type.
 */
using System;
using System.Linq;
using valvinia.mod;
using valvinia.mod.rsem;
using OBVEVO.Domain.Mails;

namespace Reporting2;

/// <summary>
/// Предоставляет методы расширения для типа <see cref="EmailLetterModel"/>.
/// </summary>
internal static class EmailLetterMapper
{
    /// <summary>
    /// Método de extensão da classe LetterModel que retorna a instância correspondente da classe rsem_На_отправку.
    /// </summary>
    /// <param name="request">Informações da carta.</param>
    /// <returns>Informações da carta no formato do serviço.</returns>
    /// <exception cref="ArgumentNullException"></exception>
    public static На_отправку ToSendTask(this EmailLetterModel request)
    {
        // Only a null request throws; a null From or To leaves that correspondent's email and name
        // null.
        if (request == null) throw new ArgumentNullException(nameof(request));

        var from = new Correspondent
        {
            email = request.From?.Email,
            name = request.From?.Name
        };
        var to = new Correspondent
        {
            email = request.To?.Email,
            name = request.To?.Name
        };
        // Attachments stays null, not an empty array, when the source list is null or has no
        // items.
        Attachment[] attachments = null;
        if (request.Attachments != null && request.Attachments.Any())
        {
            attachments = request.Attachments.Select(x => new Attachment()
            {
                filename = x.FileName,
                content = x.Content
            }).ToArray();
        }

        // The letter always has exactly one recipient, taken from request.To.
        var letter = new Letter
        {
            from = from,
            to = [to],
            subject = request.Subject,
            body_html = request.BodyHtml,
            body_txt = request.BodyText,
            attachments = attachments
        };

        // Task details go through the constructor, and the letter is assigned afterwards in the
        // object initializer.
        return new На_отправку(new()
        {
            номер_договора = request.ContractNumber,
            АУ = new()
            {
                фамилия = request.Manager.LastName,
                имя = request.Manager.FirstName,
                отчество = request.Manager.MiddleName,
                ИНН = request.Manager.INN
            },
            должник = new()
            {
                фамилия = request.Debtor.LastName,
                имя = request.Debtor.FirstName,
                отчество = request.Debtor.MiddleName,
                ИНН = request.Debtor.INN
            },
            тип = request.Type
        })
        {
            письмо = letter
        };
    }
}
