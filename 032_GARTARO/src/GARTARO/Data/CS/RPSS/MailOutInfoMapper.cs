namespace GARTARO.Data.CS.RPSS
{
    using System;
    using System.IO;
    using OBVEVO.Domain.Mail.RPSS;
    using OBVEVO.Domain.Mails;
    using OBVEVO.Domain.PacketRequest;

    /// <summary>
    /// Мэппинг объекта <see cref="MailOutInfo"/> в запрос для отправки письма в СМЭВ (РПСС). Порядок вложений: первое — документ, второе — ЭЦП.
    /// </summary>
    public static class MailOutInfoMapper
    {
        /// <summary>
        /// Преобразовать объект исходящего письма <see cref="MailOutInfo"/> в запрос для отправки письма в СМЭВ (РПСС). Порядок вложений: первое — документ, второе — ЭЦП.
        /// </summary>
        /// <param name="mailOutInfo">Исходящее письмо.</param>
        /// <param name="managerInfo">Управляющий (отправитель).</param>
        /// <returns>Запрос для отправки исходящего письма в СМЭВ (РПСС).</returns>
        /// <exception cref="ArgumentNullException">Параметр <paramref name="mailOutInfo"/> пуст.</exception>
        public static SendLetterRequest MapToSendLetterRequest(MailOutInfo mailOutInfo, ManagerInfo managerInfo)
        {
            if (mailOutInfo == null)
            {
                throw new ArgumentNullException(nameof(mailOutInfo));
            }

            var request = new SendLetterRequest
            {
                Data = new LetterMetaInfo
                {
                    Requisites = MapLetterRequisites(mailOutInfo),
                    From = MapLetterContact(managerInfo),
                    To = MapLetterContact(mailOutInfo),
                },
            };

            // Attachment order is positional: the first file is always the document and the second
            // the signature; files beyond the second are not sent.
            if (mailOutInfo.AttachedFiles != null && mailOutInfo.AttachedFiles.Length > 0)
            {
                request.Attachment = MapAttachment(mailOutInfo.AttachedFiles[0]);

                if (mailOutInfo.AttachedFiles.Length > 1)
                {
                    request.Sign = MapAttachment(mailOutInfo.AttachedFiles[1]);
                }
            }

            return request;
        }

        private static LetterRequisites MapLetterRequisites(MailOutInfo mailOut) =>
            new LetterRequisites
            {
                Title = DocumentNameOrDefault(mailOut.DocumentName),
                SendDate = mailOut.SendDate.ToString("dd.MM.yyyy"),
                RegNumber = mailOut.MailNumber ?? string.Empty,
                RequestType = mailOut.RequestType,
            };

        /// <summary>
        /// The sender is always marked as a person. The address is read through CorrespondAddress
        /// without a null check.
        /// </summary>
        private static LetterContact MapLetterContact(ManagerInfo manager) =>
            new LetterContact
            {
                IsPerson = true,
                LastName = FullNamePartOrEmpty(manager.FullNames.Nominative, p => p.Length > 0 ? p[0] : string.Empty),
                FirstName = FullNamePartOrEmpty(manager.FullNames.Nominative, p => p.Length > 1 ? p[1] : string.Empty),
                MiddleName = FullNamePartOrEmpty(manager.FullNames.Nominative, p => p.Length > 2 ? p[2] : string.Empty),
                INN = manager.INN,
                FullName = manager.FullNames.Nominative,
                Address = manager.CorrespondAddress.полныйАдрес,
            };

        private static LetterContact MapLetterContact(MailOutInfo mailOut)
        {
            // Only a request of type Debtor (a natural-person debtor) makes the recipient a person with split name
            // parts; any other type is sent as an organisation with FullName set and the name
            // parts left empty.
            bool isDebtor = mailOut.RequestType == RequestTypeEnum.Debtor;

            return new LetterContact
            {
                IsPerson = isDebtor,
                LastName = isDebtor ? FullNamePartOrEmpty(mailOut.RecipientName, p => p.Length > 0 ? p[0] : string.Empty) : string.Empty,
                FirstName = isDebtor ? FullNamePartOrEmpty(mailOut.RecipientName, p => p.Length > 1 ? p[1] : string.Empty) : string.Empty,
                MiddleName = isDebtor ? FullNamePartOrEmpty(mailOut.RecipientName, p => p.Length > 2 ? p[2] : string.Empty) : string.Empty,
                INN = mailOut.RecipientINN ?? string.Empty,
                FullName = isDebtor ? string.Empty : mailOut.RecipientName ?? string.Empty,
                Address = mailOut.RecipientAddress ?? string.Empty,
            };
        }

        /// <summary>
        /// Returns null when the file does not exist, so a missing document or signature leaves the
        /// matching request field unset rather than throwing.
        /// </summary>
        private static LetterAttachment MapAttachment(string path) =>
            File.Exists(path)
                ? new LetterAttachment
                {
                    FileName = Path.GetFileName(path),
                    Content = File.ReadAllBytes(path),
                }
                : null;

        private static string DocumentNameOrDefault(string value) =>
            value ?? "Исходящее письмо";

        /// <summary>
        /// Splits on the separator and drops empty entries, so repeated spaces do not shift parts:
        /// "Ivanov  Ivan Petrovich" gives last "Ivanov", first "Ivan", middle "Petrovich". A single
        /// word fills only the last name; a fourth word onward is ignored.
        /// </summary>
        private static string FullNamePartOrEmpty(string value, Func<string[], string> part, char separator = ' ')
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return string.Empty;
            }

            // Under RemoveEmptyEntries, whitespace-only input cannot reach this line, since it
            // returns early above.
            var parts = value.Split(new[] { separator }, StringSplitOptions.RemoveEmptyEntries);

            return parts.Length == 0 ? string.Empty : part.Invoke(parts);
        }
    }
}
