using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Procedures;
using Slepov.Russian.Morpher;

namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// Turns liability claims into SubsidiaryInfo rows and assembles the notice text; all members
    /// are static and keep no state between calls.
    /// </summary>
    public class SubsidiaryReportBuilder
    {
        public static void AddOrMergeSubsidiaryInfo(global::App.Exposure.OrderBook claim, List<OBVEVO.Domain.Procedures.SubsidiaryInfo> items, bool matchResult = false, bool useEndDate = false)
        {
            List<string> participants = new List<string>();

            foreach (global::App.Messages.MeetingRecord record in claim.Ordinal())
            {
                participants.Add(SubsidiaryReportBuilder.DescribeParticipant(record));
            }


            DateTime? claimDate = useEndDate ? claim.EndDate() : claim.StartDate();
            SubsidiaryInfo info ;
            if (matchResult)
            {
                // A row only matches when its date is set and equal to the claim date, so claims
                // with no date never merge and always add a new row.
                info = items.FirstOrDefault((SubsidiaryInfo s) => (s.ДатаТребований.HasValue && s.ДатаТребований == claimDate) && s.СуммаТребований == claim.Amount() && !string.IsNullOrEmpty(s.Результат) && s.Результат == claim.Note()
                    );
            }
            else
            {
                // A null claim amount only equals a row whose СуммаТребований is also null.
                info = items.FirstOrDefault((SubsidiaryInfo s) => (s.ДатаТребований.HasValue && s.ДатаТребований == claimDate) && s.СуммаТребований == claim.Amount()
                    );
            }
            // No matching row: a new one is added carrying this claim's participants, date, amount
            // and note.
            if (info == null)
            {
                info = new SubsidiaryInfo();

                info.ПривлечённыеЛица = string.Join(Environment.NewLine, participants);

                if (claim.Amount().HasValue)
                {
                    info.СуммаТребований = claim.Amount().Value;
                }
                info.ДатаТребований = claimDate;
                // Stored as empty rather than null so that later matching on Результат treats this
                // row the same as a claim with an empty note.
                info.Результат = ( claim.Note() ?? String.Empty);
                // Set from this claim alone; a later merge into the row forces it to true whatever
                // the count here.
                info.НесколькоПривлекаемыхЛиц = claim.Ordinal().Count > 1;

                items.Add(info);
            }
            else
            {
                // Merging appends the new participants on new lines without checking for repeats,
                // so a person on two matching claims is listed twice.
                info.ПривлечённыеЛица = String.Format("{0}{1}{2}", info.ПривлечённыеЛица, Environment.NewLine, string.Join(Environment.NewLine, participants));
                // Any merge means the row now covers more than one claim, so it is marked as
                // having several parties even when each claim named one.
                info.НесколькоПривлекаемыхЛиц = true;
            }   
        }

        /// <summary>
        /// Always adds a new row, with no matching or merging, and keeps a null amount or note as
        /// null.
        /// </summary>
        public static void AddSubsidiaryInfo(global::App.Exposure.OrderBook claim, List<OBVEVO.Domain.Procedures.SubsidiaryInfo> items)
        {
            List<string> participants = new List<string>();

            foreach (global::App.Messages.MeetingRecord record in claim.Ordinal())
            {
                participants.Add(SubsidiaryReportBuilder.DescribeParticipantWithStatus(record));
            }

            SubsidiaryInfo info = new SubsidiaryInfo();
            info.ДатаТребований = claim.StartDate();
            info.Результат = claim.Note();
            info.СуммаТребований = claim.Amount();
            info.ПривлечённыеЛица = string.Join(Environment.NewLine, participants);
            info.НесколькоПривлекаемыхЛиц = claim.Ordinal().Count > 1;

            items.Add(info);
        }

        /// <summary>
        /// knownParticipants is shared across calls and is updated here, so each described party is
        /// listed at most once over all claims passed with the same set.
        /// </summary>
        public static void AddDistinctSubsidiaryInfo(global::App.Exposure.OrderBook claim, List<OBVEVO.Domain.Procedures.SubsidiaryInfo> items, HashSet<string> knownParticipants)
        {
            List<string> participants = new List<string>();
            foreach (global::App.Messages.MeetingRecord record in claim.Ordinal())
            {
                string description = SubsidiaryReportBuilder.DescribeParticipantDative(record);
                // HashSet.Add returns false for a text already seen, so only first occurrences are
                // kept; two parties giving the same text are counted as one.
                if (knownParticipants.Add(description))
                {
                    participants.Add(description);
                }
            }
              

            // When every party was already listed the claim adds no row at all, so its date and
            // amount are dropped from the output.
            if (participants.Count == 0)
            {
                return;
            }

            SubsidiaryInfo info = new SubsidiaryInfo();
            info.ДатаТребований = claim.StartDate();
            info.Результат = claim.Note();
            info.СуммаТребований = claim.Amount();
            info.ПривлечённыеЛица = string.Join(Environment.NewLine, participants);
            // Counts all parties on the claim, including those filtered out above as already
            // listed.
            info.НесколькоПривлекаемыхЛиц = claim.Ordinal().Count > 1;

            items.Add(info);
        }

        /// <summary>
        /// Describes a party in the genitive case; active members show ИНН and ОГРН, the others
        /// ИНН, СНИЛС and an address.
        /// </summary>
        private static string DescribeParticipant(global::App.Messages.MeetingRecord record)
        {
            StringBuilder text = new StringBuilder();
            StringBuilder details = new StringBuilder();
            global::App.Messages.MemberRecord member = record.Member();
            if (member.IsActive())
            {
                text.Append(global::AmaCore.TextUtils.DeclinePhrase(member.GetDisplayText(), OBVEVO.Domain.Declension.Padezh.Genitive));
                if (!string.IsNullOrEmpty(member.BirthPlace()))
                {
                    // ИНН and ОГРН are appended with no separator between them.
                    details.AppendFormat("ИНН {0}", member.BirthPlace());
                }
                if (!string.IsNullOrEmpty(member.DocumentCode()))
                {
                    details.AppendFormat("ОГРН {0}", member.DocumentCode());
                }
                // Always adds brackets, so a member with neither number gets an empty "()" after
                // the name.
                text.AppendFormat(" ({0})", details);
            }
            else
            {
                text.Append(global::AmaCore.TextUtils.DeclinePhrase(member.GetDisplayText(), OBVEVO.Domain.Declension.Padezh.Genitive));
                global::App.Messages.AddressFields postalAddress = member.PostalAddress();
                string address = postalAddress != null ? global::AmaCore.TextUtils.JoinWithSeparators(postalAddress.Line1(), postalAddress.Line2(), postalAddress.Line3(), postalAddress.Line4()) : String.Empty;
                // Falls back to the registered address only when the postal one is missing or
                // joins to empty; a null registered address then throws.
                if (string.IsNullOrEmpty(address))
                {
                    global::App.Messages.AddressFields registeredAddress = member.RegisteredAddress();
                    address = global::AmaCore.TextUtils.JoinWithSeparators(registeredAddress.Line1(), registeredAddress.Line2(), registeredAddress.Line3(), registeredAddress.Line4());
                }
                if (!string.IsNullOrEmpty(member.BirthPlace()) || !string.IsNullOrEmpty(member.Notes()) || !string.IsNullOrEmpty(address))
                {
                    if (!string.IsNullOrEmpty(member.BirthPlace()))
                    {
                        details.AppendFormat("ИНН {0}", member.BirthPlace());
                    }
                    if (!string.IsNullOrEmpty(member.Notes()))
                    {
                        if (details.Length > 0)
                        {
                            details.Append(Environment.NewLine);
                        }
                        details.AppendFormat("СНИЛС {0}", member.Notes());
                    }
                    if (!string.IsNullOrEmpty(address))
                    {
                        if (details.Length > 0)
                        {
                            details.Append(Environment.NewLine);
                        }
                        details.AppendFormat("Р/С {0}", address);
                    }
                }
                // Brackets are added only when at least one detail exists, unlike the active
                // branch above.
                if (details.Length > 0)
                {
                    text.AppendFormat(" ({0})", details);
                }
            }
            return text.ToString();
        }

        /// <summary>
        /// Same genitive description, but with the party status, taking the postal address note
        /// first, then the registered one, else "Должник".
        /// </summary>
        private static string DescribeParticipantWithStatus(global::App.Messages.MeetingRecord record)
        {
            StringBuilder text = new StringBuilder();
            StringBuilder details = new StringBuilder();
            global::App.Messages.MemberRecord member = record.Member();
            if (member.IsActive())
            {
                text.Append(global::AmaCore.TextUtils.DeclinePhrase(member.GetDisplayText(), global::OBVEVO.Domain.Declension.Padezh.Genitive));
                string status = "Должник";
                if (member.PostalAddress() != null && !string.IsNullOrEmpty(member.PostalAddress().Note()))
                {
                    status = member.PostalAddress().Note();
                }
                else if (member.RegisteredAddress() != null && !string.IsNullOrEmpty(member.RegisteredAddress().Note()))
                {
                    status = member.RegisteredAddress().Note();
                }
                // The opening bracket and "; " are written into details and the whole is wrapped
                // in brackets again below, so the output starts with "((" and keeps a trailing ";
                // " when no numbers exist.
                details.AppendFormat("(статус привлечённого лица - {0}; ", status);

                if (!string.IsNullOrEmpty(member.BirthPlace()))
                {
                    details.AppendFormat("ИНН {0}", member.BirthPlace());
                }
                if (!string.IsNullOrEmpty(member.DocumentCode()))
                {
                    details.AppendFormat("ОГРН {0}", member.DocumentCode());
                }
                text.AppendFormat("({0})", details);
            }
            else
            {
                text.Append(global::AmaCore.TextUtils.DeclinePhrase(member.GetDisplayText(), global::OBVEVO.Domain.Declension.Padezh.Genitive));
                global::App.Messages.AddressFields postalAddress = member.PostalAddress();
                string status = (postalAddress != null) ? postalAddress.Note() : String.Empty;
                if (string.IsNullOrEmpty(status))
                {
                    // Reached when the postal note is empty or the postal address is null;
                    // RegisteredAddress() is not checked for null here.
                    status = member.RegisteredAddress().Note();
                }
                if (String.IsNullOrEmpty(status))
                {
                    status = "Должник";
                }
                // status is never empty at this point because of the default above, so this block
                // always runs.
                if (!string.IsNullOrEmpty(member.BirthPlace()) || !string.IsNullOrEmpty(member.Notes()) || !string.IsNullOrEmpty(status))
                {
                    if (!string.IsNullOrEmpty(status))
                    {
                        details.AppendFormat("статус привлечённого лица - {0}", status);
                    }

                    if (!string.IsNullOrEmpty(member.BirthPlace()))
                    {
                        if (details.Length > 0)
                        {
                            details.Append("; ");
                        }
                        details.AppendFormat( "ИНН {0}",member.BirthPlace()) ;
                    }

                    if (!string.IsNullOrEmpty(member.Notes()))
                    {
                        if (details.Length > 0)
                        {
                            details.Append("; ");
                        }
                        details.AppendFormat("СНИЛС {0}", member.Notes());
                    }
                }

                if (details.Length > 0)
                {
                    text.AppendFormat("({0})", details);
                }
            }
                return text.ToString();
        }

        /// <summary>
        /// Dative-case variant used for the distinct list; its output is the key for
        /// de-duplication, so any wording change alters which parties count as repeats.
        /// </summary>
        private static string DescribeParticipantDative(global::App.Messages.MeetingRecord record)
        {
            StringBuilder text = new StringBuilder();
            StringBuilder details = new StringBuilder();
            global::App.Messages.MemberRecord member = record.Member();
            if (member.IsActive())
            {
                // The analyser's РодЧисло is converted to a flag that selects the title declension
                // form.
                bool flag = Convert.ToBoolean(new Склонятель().Проанализировать(member.GetDisplayText()).РодЧисло);
                text.Append(global::PersonalPropertyReports.TitleDeclensionFormatter.DeclineTitle(member.GetDisplayText(), Padezh.Dative, flag));
                string status = "Должник";
                if (member.PostalAddress() != null && !string.IsNullOrEmpty(member.PostalAddress().Note()))
                {
                    status = member.PostalAddress().Note();
                }
                else if (member.RegisteredAddress() != null && !string.IsNullOrEmpty(member.RegisteredAddress().Note()))
                {
                    status = member.RegisteredAddress().Note();
                }
                details.AppendFormat("(статус привлечённого лица - {0}; ", status);

                if (!string.IsNullOrEmpty(member.BirthPlace()))
                {
                    details.AppendFormat("ИНН {0}", member.BirthPlace());
                }
                if (!string.IsNullOrEmpty(member.DocumentCode()))
                {
                    details.AppendFormat("ОГРН {0}", member.DocumentCode());
                }
                text.AppendFormat("({0})", details);
            }
            else
            {
                // Inactive members are declined by the general phrase helper, not the title
                // formatter used for active ones.
                text.Append(global::AmaCore.TextUtils.DeclinePhrase(member.GetDisplayText(), Padezh.Dative));
                global::App.Messages.AddressFields postalAddress = member.PostalAddress();
                string status = postalAddress != null ? postalAddress.Note() : String.Empty;
                if (string.IsNullOrEmpty(status))
                {
                    status = member.RegisteredAddress().Note();
                }
                if (string.IsNullOrEmpty(status))
                {
                    status = "Должник";
                }
                if (!string.IsNullOrEmpty(member.BirthPlace()) || !string.IsNullOrEmpty(member.Notes()) || !string.IsNullOrEmpty(status))
                {
                    if (!string.IsNullOrEmpty(status))
                    {
                        details.AppendFormat("статус привлечённого лица - {0}", status);
                    }

                    if (!string.IsNullOrEmpty(member.BirthPlace()))
                    {
                        if (details.Length > 0)
                        {
                            details.Append("; ");
                        }
                        details.AppendFormat("ИНН {0}", member.BirthPlace());
                    }

                    if (!string.IsNullOrEmpty(member.Notes()))
                    {
                        if (details.Length > 0)
                        {
                            details.Append("; ");
                        }
                        details.AppendFormat("СНИЛС {0}", member.Notes());
                    }
                }

                if (details.Length > 0)
                {
                    text.AppendFormat("({0})", details);
                }
            }

            return text.ToString();
        }

        /// <summary>
        /// Builds the full notice: procedure header, parties list or a not-found sentence, then
        /// case details and rights, with the hearing date added last.
        /// </summary>
        public static string BuildMessageText(EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, List<SubsidiaryInfo> items)
        {
            StringBuilder SubsidiaryLine = new StringBuilder();

            SubsidiaryLine.Append(ProcedureMessageBuilder.BuildMessage(settings, procedure, debtor, manager, true));
            SubsidiaryLine.AppendLine().AppendLine();

            string Title = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, OBVEVO.Domain.Declension.Padezh.Nominative, false, false, true);
            string DutyTitle = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, OBVEVO.Domain.Declension.Padezh.Dative, false, false, true);
            if (!items.Any())
            {
                SubsidiaryLine.AppendFormat("Привлеченные третьи лица, для которых предусмотрена процедура банкротства, {0} не установлены", Title);
            }
            else
            {
                // Rows with blank party text are left out of the list, yet their presence still
                // selects the "information" wording over "not found".
                List<string> SubsidiaryItems = items.Where((SubsidiaryInfo p) => !string.IsNullOrWhiteSpace(p.ПривлечённыеЛица)).Select((SubsidiaryInfo p) => p.ПривлечённыеЛица).ToList();

                string SubsiadiaryTermText = string.Join(Environment.NewLine, SubsidiaryItems);

                // The title and the party list are joined with no space or line break between
                // them.
                SubsidiaryLine.AppendFormat("Информация о привлеченных третьих лицах, для которых предусмотрена процедура банкротства. {0}{1}", Title, SubsiadiaryTermText);
            }

            SubsidiaryLine.AppendLine().AppendLine();

            string DutyTermText = String.Empty;
            // The configured case text comes first, then parts joined from manager columns, then a
            // fixed sentence, so the case part is never empty.
            string BankruptcyCaseRow = global::DataSync.ProcedureService.GetRowValueText(manager, "BankruptcyCaseInEnforcement", String.Empty);
            if (string.IsNullOrEmpty(BankruptcyCaseRow))
            {
                BankruptcyCaseRow = global::AmaCore.TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, global::AmaCore.TextUtils.JoinMode.Standard);
            }
            if (string.IsNullOrEmpty(BankruptcyCaseRow))
            {
                BankruptcyCaseRow = "Сведения о деле о банкротстве отсутствуют";
            }
            DutyTermText += BankruptcyCaseRow;
            SubsidiaryLine.AppendFormat("Информация о привлеченных лицах, для которых предусмотрена процедура банкротства. {0} вправе {1} знакомиться с материалами данных дел, получать выдержки из материалов {2}", Title, DutyTitle, DutyTermText);
            // Passes no contact row; AppendHearingDate decides what is added.
            return TextExtensions.AppendHearingDate(SubsidiaryLine.ToString(), settings, procedure, (global::CreditorRegistry.BankContactCollection.ContactRow)null);
        }

        /// <summary>
        /// Builds one row like AddOrMergeSubsidiaryInfo does but neither searches nor adds to any
        /// list; the caller owns the result.
        /// </summary>
        public static SubsidiaryInfo CreateSubsidiaryInfo(global::App.Exposure.OrderBook claim, bool useEndDate)
        {
            List<string> participants = new List<string>();

            foreach (global::App.Messages.MeetingRecord record in claim.Ordinal())
            {
                participants.Add(SubsidiaryReportBuilder.DescribeParticipant(record));
            }

            SubsidiaryInfo info = new SubsidiaryInfo();
            info.ПривлечённыеЛица = string.Join(Environment.NewLine, participants);
            if (claim.Amount().HasValue)
            {
                info.СуммаТребований = claim.Amount().Value;
            }
            info.ДатаТребований = useEndDate ? claim.EndDate() : claim.StartDate();
            info.Результат = (claim.Note() ?? String.Empty);
            info.НесколькоПривлекаемыхЛиц = claim.Ordinal().Count > 1;

            return info;
        }
    }
}
