/*
 * Converts an EmailLetterModel into the mailing service's На_отправку. The sender and the single
 * recipient are copied null-safely. Attachments stay null when the model has none. The manager,
 * debtor, contract number and type go into the task object, and the letter is attached after
 * construction.
 */
using valvinia.mod.rsem;
using OBVEVO.Domain.Mails;
using System;
using System.Linq;

namespace gartaro.mod.modules.rsem
{
    internal static class EmailLetterModelMapping
    {
        /// <summary>
        /// Преобразование <see cref="EmailLetterModel"/> в <see cref="На_отправку"/>
        /// </summary>
        /// <param name="model">Модель</param>
        public static valvinia.mod.rsem.На_отправку MapToНаОтправку(this EmailLetterModel model)
        {
            if (model == null)
                throw new ArgumentNullException(nameof(model));

            // A null From or To still yields a Correspondent, just with null email and name, and
            // the letter always has exactly one recipient.
            var from = new Correspondent
            {
                email = model.From?.Email,
                name = model.From?.Name
            };

            var to = new Correspondent
            {
                email = model.To?.Email,
                name = model.To?.Name
            };

            Attachment[] attachments = null;
            // An empty list is treated like null, so the service gets no attachments array at all
            // rather than an empty one.
            if (model.Attachments != null && model.Attachments.Any())
            {
                attachments = model.Attachments.Select(a => new Attachment
                {
                    filename = a.FileName,
                    content = a.Content
                }).ToArray();
            }

            var letter = new Letter
            {
                from = from,
                to = new[] { to },
                subject = model.Subject,
                body_html = model.BodyHtml,
                body_txt = model.BodyText,
                attachments = attachments
            };

            // Manager and Debtor are dereferenced without checks, so both must be set on the model
            // or this throws NullReferenceException.
            var result = new valvinia.mod.rsem.На_отправку(
                new valvinia.mod.rsem.Задание_на_отправку_email_without_letter()
                {
                    номер_договора = model.ContractNumber,
                    АУ = new valvinia.mod.АУ()
                    {
                        фамилия = model.Manager.LastName,
                        имя = model.Manager.FirstName,
                        отчество = model.Manager.MiddleName,
                        ИНН = model.Manager.INN
                    },
                    должник = new valvinia.mod.Должник()
                    {
                        фамилия = model.Debtor.LastName,
                        имя = model.Debtor.FirstName,
                        отчество = model.Debtor.MiddleName,
                        ИНН = model.Debtor.INN
                    },
                    тип = model.Type
                });
            // The letter is set on the result after construction because the task type passed to
            // the constructor does not carry one.
            result.письмо = letter;
            return result;
        }
    }
}
