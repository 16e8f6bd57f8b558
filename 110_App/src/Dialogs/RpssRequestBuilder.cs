/*
 * Builds a SendLetterRequest for the sending API from an outgoing letter and its sender's data.
 * BuildRequest assembles the letter requisites, a sender contact and a recipient contact, then
 * loads up to two attached files from disk as the attachment and its signature. The three Take
 * helpers split personal names into surname, first name and middle name by reading the first,
 * second and third space-separated word.
 */
namespace Dialogs
{
    using System;
    using System.IO;
    using OBVEVO.Domain.Mail.RPSS;
    using OBVEVO.Domain.Mails;
    using OBVEVO.Domain.PacketRequest;

    /// <summary>
    /// Конвертация форматов в API отправки.
    /// </summary>
    public static class RpssRequestBuilder
    {
        /// <summary>
        /// Конвертация <see cref="MailOutInfo" /> в <see cref="SendLetterRequest" />.
        /// </summary>
        /// <param name="email">Отправляемое письмо.</param>
        /// <param name="managerInfo">Инф-я об отправителе.</param>
        /// <returns>Результат конвертации.</returns>
        public static SendLetterRequest BuildRequest(MailOutInfo email, ManagerInfo managerInfo)
        {
            // A null email fails here with ArgumentNullException before any part of the request is
            // built.
            if (email == null)
            {
                throw new ArgumentNullException("email");
            }

            SendLetterRequest request = new SendLetterRequest();
            request.Data = new LetterMetaInfo
            {
                Requisites = CreateLetterRequisites(email),
                From = CreateLetterManager(managerInfo),
                To = CreateLetterRecipient(email)
            };

            // Position in AttachedFiles decides each file's role: the first path becomes the
            // attachment, the second the signature, and any further paths are not sent. A null or
            // empty array leaves both unset.
            if (email.AttachedFiles != null && email.AttachedFiles.Length > 0)
            {
                request.Attachment = CreateLetterFile(email.AttachedFiles[0]);
                if (email.AttachedFiles.Length > 1)
                {
                    request.Sign = CreateLetterFile(email.AttachedFiles[1]);
                }
            }

            return request;
        }

        /// <summary>
        /// Конвертация в cписок реквизитов письма.
        /// </summary>
        /// <param name="email">Отправляемое письмо.</param>
        /// <returns>Список реквизитов.</returns>
        private static LetterRequisites CreateLetterRequisites(MailOutInfo email)
        {
            // A missing document name becomes a default title, and a missing mail number becomes
            // an empty string. The send date is written as a two-digit day, a two-digit month and
            // a four-digit year, separated by dots.
            return new LetterRequisites
            {
                Title = email.DocumentName ?? "Документ",
                SendDate = email.SendDate.ToString("dd.MM.yyyy"),
                RegNumber = email.MailNumber ?? string.Empty,
                RequestType = email.RequestType
            };
        }

        /// <summary>
        /// Конвертация в отправителя письма.
        /// </summary>
        /// <param name="managerInfo">Инф-я об отправителе.</param>
        /// <returns>Реквизиты отправителя.</returns>
        private static LetterContact CreateLetterManager(ManagerInfo managerInfo)
        {
            // The sender is always sent as a person. The nominative full name is split into its
            // parts and is also passed whole as FullName, and the address comes from the
            // correspondence address.
            return new LetterContact
            {
                IsPerson = true,
                LastName = TakeSurname(managerInfo.FullNames.Nominative),
                FirstName = TakeFirstName(managerInfo.FullNames.Nominative),
                MiddleName = TakeSecondName(managerInfo.FullNames.Nominative),
                INN = managerInfo.INN,
                FullName = managerInfo.FullNames.Nominative,
                Address = managerInfo.CorrespondAddress.полныйАдрес
            };
        }

        /// <summary>
        /// Конвертация получателя письма.
        /// </summary>
        /// <param name="email">Отправляемое письмо.</param>
        /// <returns>Реквизиты.</returns>
        private static LetterContact CreateLetterRecipient(MailOutInfo email)
        {
            // Only Debtor requests treat the recipient as a person; then RecipientName is split
            // into name parts and FullName stays empty. For every other request type the name
            // parts are empty and FullName carries the whole name.
            bool isPhysicalPerson = email.RequestType == RequestTypeEnum.Debtor;

            return new LetterContact
            {
                IsPerson = isPhysicalPerson,
                LastName = isPhysicalPerson ? TakeSurname(email.RecipientName) : string.Empty,
                FirstName = isPhysicalPerson ? TakeFirstName(email.RecipientName) : string.Empty,
                MiddleName = isPhysicalPerson ? TakeSecondName(email.RecipientName) : string.Empty,
                INN = email.RecipientINN ?? string.Empty,
                FullName = isPhysicalPerson ? string.Empty : email.RecipientName ?? string.Empty,
                Address = email.RecipientAddress ?? string.Empty
            };
        }

        /// <summary>
        /// Конвертация файла письма.
        /// </summary>
        /// <param name="fileName">Файл.</param>
        /// <returns>Результат конвертации.</returns>
        private static LetterAttachment CreateLetterFile(string fileName)
        {
            // A path that does not exist yields null instead of an exception, so the request is
            // still built with that slot empty. An existing file is read fully into memory and
            // sent under its bare file name.
            if (File.Exists(fileName))
            {
                return new LetterAttachment
                {
                    FileName = Path.GetFileName(fileName),
                    Content = File.ReadAllBytes(fileName)
                };
            }

            return null;
        }

        /// <summary>
        /// Получить фамилию.
        /// </summary>
        /// <param name="fullName">Полное ФИО.</param>
        /// <returns>Фамилия.</returns>
        private static string TakeSurname(string fullName)
        {
            if (string.IsNullOrWhiteSpace(fullName))
            {
                return string.Empty;
            }

            // Splitting only on the space character, with empty entries removed, lets repeated
            // spaces pass: "A  B C" gives A, B and C, so the surname is A.
            string[] arrFullName = fullName.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (arrFullName.Length == 0)
            {
                return string.Empty;
            }

            return arrFullName[0];
        }

        /// <summary>
        /// Получить имя.
        /// </summary>
        /// <param name="fullName">Полное ФИО.</param>
        /// <returns>Имя.</returns>
        private static string TakeFirstName(string fullName)
        {
            if (string.IsNullOrWhiteSpace(fullName))
            {
                return string.Empty;
            }

            string[] arrFullName = fullName.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            // With a single word such as "A" there is no second part, so the first name is empty.
            if (arrFullName.Length <= 1)
            {
                return string.Empty;
            }

            return arrFullName[1];
        }

        /// <summary>
        /// Получить отчество.
        /// </summary>
        /// <param name="fullName">Полное ФИО.</param>
        /// <returns>Отчество.</returns>
        private static string TakeSecondName(string fullName)
        {
            if (string.IsNullOrWhiteSpace(fullName))
            {
                return string.Empty;
            }

            // Two words leave the middle name empty, and a fourth or later word is never read by
            // any of the three helpers.
            string[] arrFullName = fullName.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (arrFullName.Length <= 2)
            {
                return string.Empty;
            }

            return arrFullName[2];
        }
    }
}
