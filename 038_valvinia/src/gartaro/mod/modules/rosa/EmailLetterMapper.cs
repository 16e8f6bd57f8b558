/*
 * Builds an EmailLetterModel for a request to open special accounts from a procedure's requisites,
 * then fills it in place. MapToEmailLetterModel sets the manager, the debtor, the fixed letter
 * type and the sender, and leaves Subject and BodyText empty. AddAttachment, SetSubject and
 * SetBodyTxt each change the same instance and return it, so calls can be chained in any order.
 * The sender address is picked by priority between the manager's ELK account, the procedure and
 * the manager's own record.
 */
using OBVEVO.Common;
using OBVEVO.Domain.Mails;
using System;
using System.Collections.Generic;
using System.IO;

namespace gartaro.mod.modules.rosa
{
    internal static class EmailLetterMapper
    {
        private const string LETTER_TYPE = "в BRILEVAN открыть счета";

        /// <summary>
        /// Returns the first non-empty argument in the given order; managerEmail is returned as the
        /// last resort even if it is null or empty. Example: ("", "p@x", "m@x") gives "p@x".
        /// </summary>
        private static string GetPriorEmail(string elkEmail, string procedureEmail, string managerEmail)
        {
            if (!string.IsNullOrEmpty(elkEmail))
                return elkEmail;
            if (!string.IsNullOrEmpty(procedureEmail))
                return procedureEmail;
            return managerEmail;
        }

        internal static EmailLetterModel MapToEmailLetterModel(this qualavik.obledor.seed.РеквизитыПроцедуры data)
        {
            // The ELK address only counts when ЕстьЛК is true, and the procedure address only when
            // ИспользоватьEmailПроцедуры is set; otherwise an empty string is passed, so
            // GetPriorEmail falls through to the next source.
            var email = GetPriorEmail(
                data.РеквизитыАУ.УчетныеДанныеЕЛК?.ЕстьЛК is true ? data.РеквизитыАУ.УчетныеДанныеЕЛК?.Email : string.Empty,
                data.ИспользоватьEmailПроцедуры ? data.Email : string.Empty,
                data.РеквизитыАУ.Email);

            // Only the sender is filled here; To and Attachments are left for the caller or the
            // other methods.
            return new EmailLetterModel
            {
                Manager = new EmailPersonInfo
                {
                    LastName = data.РеквизитыАУ.Фамилия,
                    FirstName = data.РеквизитыАУ.Имя,
                    MiddleName = data.РеквизитыАУ.Отчество,
                    INN = data.РеквизитыАУ.ИНН
                },
                Debtor = new EmailPersonInfo
                {
                    LastName = data.РеквизитыДолжника.Фамилия,
                    FirstName = data.РеквизитыДолжника.Имя,
                    MiddleName = data.РеквизитыДолжника.Отчество,
                    INN = data.РеквизитыДолжника.ИНН
                },
                Type = LETTER_TYPE,
                From = new EmailCorrespondent
                {
                    Name = StringUtils.ShortName(data.РеквизитыАУ.Имя, data.РеквизитыАУ.Отчество, data.РеквизитыАУ.Фамилия),
                    Email = email
                },
                Subject = string.Empty,
                BodyText = string.Empty
            };
        }

        /// <summary>
        /// Добавить архив в параметры
        /// </summary>
        /// <param name="data">Исходные данные</param>
        /// <param name="path">Полный путь к архиву</param>
        internal static EmailLetterModel AddAttachment(this EmailLetterModel data, string path)
        {
            // The list is created on first use, so repeated calls append attachments instead of
            // replacing earlier ones.
            if (data.Attachments == null)
                data.Attachments = new List<EmailAttachment>();
            // The whole file is read into memory at this point; File.ReadAllBytes throws if the
            // path does not exist or cannot be read.
            data.Attachments.Add(new EmailAttachment
            {
                FileName = Path.GetFileName(path),
                Content = File.ReadAllBytes(path)
            });

            return data;
        }

        /// <summary>
        /// Задать Subject на основе списка АУ на которых созданы процедуры
        /// </summary>
        /// <param name="data">Модель данных</param>
        /// <param name="managersLastNames">Фамилии АУ</param>
        internal static EmailLetterModel SetSubject(this EmailLetterModel data, string[] managersLastNames)
        {
            // Surnames are joined with ", "; for example {"A", "B"} ends the subject with "АУ: A,
            // B", and an empty array leaves it ending with "АУ: ".
            data.Subject = "Заявка на открытие спецсчетов должникам. АУ: " + string.Join(", ", managersLastNames);
            return data;
        }

        internal static EmailLetterModel SetBodyTxt(this EmailLetterModel data)
        {
            // Replaces any body text already set on the model.
            data.BodyText =
                "Здравствуйте!" + Environment.NewLine + Environment.NewLine +
                "Это письмо сформировано автоматически, отвечать на него не нужно. " +
                "Направляем пакет документов в формате zip для открытия счетов в банке ПАО \"Совкомбанк\". " +
                "Документы должников находятся в их личных папках, которые, в свою очередь, вложены в папки ответственных АУ." + Environment.NewLine + Environment.NewLine +
                "В случае возникновения вопросов или необходимости предоставить дополнительные данные, пожалуйста, " +
                "свяжитесь с арбитражными управляющими по электронной почте. Их адреса указаны в таблице заявки." + Environment.NewLine + Environment.NewLine +
                "Письмо подготовлено и направлено посредством программного продукта \"Помощник арбитражного управляющего\".";
            return data;
        }
    }
}
