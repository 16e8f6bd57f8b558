/*
 * Collects OrderNote entries for a procedure. It first adds one note per receipt deserialized from
 * a JSON string, then one note per outgoing mail in a date window. Each mail note carries text
 * built from the incoming responses linked to that mail. The two public entry points differ only
 * in where rows come from: repositories keyed by procedure fields, or a PersonalPropertyContext
 * that already holds them. Both share AddReceipts, AddMailNotes and BuildResponseText. The
 * optional end date defaults to the current time and also limits which responses count. Receipt
 * notes come before mail notes in the returned array, and nothing is sorted.
 */
using AmaCore;
using App.Core;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using PersonalPropertyReports;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Declension;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace Reports2
{
    public class ScheduleBuilder
    {
        public static OrderNote[] BuildSchedule(ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime? end = null)
        {
            List<OrderNote> notes = new List<OrderNote>();
            AddReceipts(notes, procedure.ReceiptsJson, end);

            DateTime start;
            // When Column36 is DB-null the window starts at DateValue1. Otherwise it starts at
            // DateValue13.
            if (procedure.IsColumn36Null())
                start = procedure.DateValue1;
            else
                start = procedure.DateValue13;

            DateTime finish = DateTime.Now;
            if (end.HasValue)
                finish = end.Value;

            List<MailOutDataSet.MailOutRow> mails = RecordRepository3.LoadByDateRangeFlagged(procedure.IdentifierValue4, start, finish, true).MailOutTable.ToList();
            // The debtor and the response rows are loaded only when at least one mail falls in the
            // window, so an empty window costs two fewer repository calls.
            if (mails.Count > 0)
            {
                DebtorFullInfo debtor = DebtorRepository.GetDebtorFullInfo(procedure.DebtorId);
                List<IncomingMailDataSet.IncomingMailRow> responses = DocumentRepository.GetDocumentsByStatus(procedure.IdentifierValue4, true).IncomingMailTable.ToList();
                AddMailNotes(notes, mails, responses, debtor, finish);
            }
            return notes.ToArray();
        }

        public static OrderNote[] BuildSchedule(PersonalPropertyContext context, DateTime? end = null)
        {
            List<OrderNote> notes = new List<OrderNote>();
            AddReceipts(notes, context.OwnerLink.ReceiptsJson, end);

            DateTime finish = end.HasValue ? end.Value : DateTime.Now;
            // The context selects the mails itself, so no start date is computed on this path and
            // only the end is passed.
            IEnumerable<MailOutDataSet.MailOutRow> mails = context.GetPaymentsInPeriod(finish);
            if (mails.Any())
            {
                DebtorFullInfo debtor = DebtorRepository.BuildDebtorFullInfoWithConnection(context.PortfolioLink);
                List<IncomingMailDataSet.IncomingMailRow> responses = context.Ownerships.IncomingMailTable.ToList();
                AddMailNotes(notes, mails, responses, debtor, finish);
            }
            return notes.ToArray();
        }

        private static void AddReceipts(List<OrderNote> notes, string receiptsJson, DateTime? end)
        {
            List<Receipt> receipts = new JavaScriptSerializer().Deserialize<List<Receipt>>(receiptsJson);
            // A null deserialization result returns with no receipt notes added.
            if (receipts == null)
                return;

            foreach (Receipt receipt in receipts)
            {
                // A receipt is skipped only when it has an issue date, an end is given, it was
                // issued after that end, and it has no footer. Receipts without a date or with a
                // footer are kept. For example, with end 1 March, a receipt issued 5 March with an
                // empty footer is skipped, and the same receipt with a footer is kept.
                if (receipt.IssueDate.HasValue && end.HasValue && receipt.IssueDate.Value > end.Value && string.IsNullOrEmpty(receipt.Footer))
                    continue;

                OrderNote note = new OrderNote();
                note.CreatedOn = receipt.IssueDate;
                note.Text = receipt.Number;
                note.Author = receipt.Issuer;
                note.Comment = receipt.Footer;
                notes.Add(note);
            }
        }

        private static void AddMailNotes(List<OrderNote> notes, IEnumerable<MailOutDataSet.MailOutRow> mails, List<IncomingMailDataSet.IncomingMailRow> responses, DebtorFullInfo debtor, DateTime date)
        {
            foreach (MailOutDataSet.MailOutRow mail in mails)
            {
                OrderNote note = new OrderNote();
                if (mail.IsCreatedOnNull())
                    note.CreatedOn = null;
                else
                    note.CreatedOn = mail.CreatedOn;
                note.Text = StringTable.MailOutNoteText();
                // A non-blank ErrorText replaces the sender as the note's author.
                if (string.IsNullOrWhiteSpace(mail.ErrorText))
                    note.Author = mail.Sender;
                else
                    note.Author = mail.ErrorText;
                // The schedule end is passed on so that responses received after it are left out
                // of the comment.
                note.Comment = BuildResponseText(mail, responses, debtor, date);
                notes.Add(note);
            }
        }

        /// <summary>
        /// Appends one fragment per answered response to this mail, with no separator added here.
        /// Any spacing must come from the format strings.
        /// </summary>
        private static string BuildResponseText(MailOutDataSet.MailOutRow mail, List<IncomingMailDataSet.IncomingMailRow> responses, DebtorFullInfo debtor, DateTime date)
        {
            StringBuilder text = new StringBuilder();
            // A response matches when its MailId equals the mail's Id and it either has no
            // received date or was received on or before date.
            List<IncomingMailDataSet.IncomingMailRow> matched = responses
                .Where(r => !r.IsMailIdNull() && r.MailId == mail.Id && (r.IsReceivedOnNull() || r.ReceivedOn <= date))
                .ToList();

            string addressee = string.Empty;
            foreach (IncomingMailDataSet.IncomingMailRow response in matched)
            {
                if (!response.IsResponded)
                    continue;

                // The addressee depends on the mail's Category. Null or an unlisted value uses the
                // response's sender name declined to genitive, and 11 adds the director's declined
                // name after LocalText487 when one exists.
                if (mail.IsCategoryNull())
                {
                    addressee = TextUtils.DeclinePhrase(response.SenderName, Padezh.Genitive);
                }
                else if (mail.Category == 13.ToString())
                {
                    addressee = debtor.FullNameGenetive;
                }
                else if (mail.Category == 11.ToString())
                {
                    addressee = debtor.ShortName;
                    string director = debtor.DirectorFirstName;
                    if (!string.IsNullOrEmpty(director))
                        addressee = addressee + StringTable.LocalText487() + TitleDeclensionFormatter.DeclineTitle(director, Padezh.Genitive, false);
                }
                else
                {
                    addressee = TextUtils.DeclinePhrase(response.SenderName, Padezh.Genitive);
                }

                // No received date gives the pending text with the addressee, unless ResponseText
                // is filled, in which case that trimmed text is used. A received date with no text
                // gives the received format with the date and addressee. A received date with text
                // gives the date plus the cleaned text.
                if (response.IsReceivedOnNull())
                {
                    if (response.IsResponseTextNull() || string.IsNullOrEmpty(response.ResponseText))
                        text.AppendFormat(StringTable.ResponsePendingFormat(), addressee);
                    else
                        text.Append(response.ResponseText.Trim());
                }
                else if (response.IsResponseTextNull())
                {
                    text.AppendFormat(StringTable.ResponseReceivedFormat(), response.ReceivedOn.ToShortDateString(), addressee);
                }
                else
                {
                    string responseText;
                    // The cleanup pattern runs only on texts longer than one character, and
                    // replaces only when it matches. The result is trimmed, then trimmed again
                    // before formatting.
                    if (response.ResponseText.Length > 1)
                    {
                        Regex cleanup = new Regex(StringTable.ResponseCleanupPattern());
                        responseText = response.ResponseText;
                        if (cleanup.Match(response.ResponseText).Success)
                            responseText = cleanup.Replace(responseText, StringTable.ResponseCleanupReplacement()).Trim();
                    }
                    else
                    {
                        responseText = response.ResponseText;
                    }
                    text.AppendFormat(StringTable.ResponseTextFormat(), response.ReceivedOn.ToShortDateString(), responseText.Trim());
                }
            }
            return text.ToString();
        }
    }
}
