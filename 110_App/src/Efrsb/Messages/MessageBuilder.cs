namespace Efrsb.Messages
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Linq;
    using System.Windows.Forms;
    using GARTARO.EFRSB.DB.Datasets;
    using GARTARO.EFRSB.DB.Models;
    using AmaCore;
    using App.Data4;
    using App.Efrsb.CreditorReport;
    using App.Quarters;
    using App.Resources;
    using AppointmentSync;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;

    public class MessageBuilder
    {
        public const byte DeadlineDays = 30;
        public const short OffsetDays = -43;
        public const byte FollowUpDays = 5;
        private const int DefaultStatisticCode = 50;

        // Methods
        public MessageBuilder()
        {
        }

        /// <summary>
        /// Opens the editor modally and returns the header it produced only when the user confirms
        /// with OK; cancel or close yields null. Message() is read inside the using block, so it
        /// runs before the dialog is disposed.
        /// </summary>
        public static DecreeHeader ShowMessageDialog(DecreeHeader header, OBVEVO.Domain.Interfaces.IEfrsbPostMessage postMessage, EfrsbMessageDialog.ViewSettings settings = null, IWin32Window owner = null)
        {
            using (EfrsbMessageDialog dialog = new EfrsbMessageDialog(header, postMessage, settings))
            {
                if (dialog.ShowDialog(owner) == DialogResult.OK)
                {
                    return dialog.Message();
                }
            }
            return null;
        }

        /// <summary>
        /// AdditionalDataInfos comes out null, not empty, when the notice is null or lacks creditor
        /// or registry rows, so the dialog gets no extra rows in that case.
        /// </summary>
        public static EfrsbMessageDialog.ViewSettings BuildDialogOptionsFromNotice(DateTime date, CreditorRegistryDataSet notice)
        {
            EfrsbMessageDialog.ViewSettings settings = new EfrsbMessageDialog.ViewSettings(date);
            settings.AdditionalDataInfos = BuildAdditionalDataInfos(notice);
            settings.StatisticCode = 50;
            settings.InstructionId = Interop.Instruction.InstructionUrlIds.EfrsbMessage;
            return settings;
        }

        /// <summary>
        /// Same settings as BuildDialogOptionsFromNotice, but the caller supplies the extra display
        /// rows directly, and they may be null.
        /// </summary>
        public static EfrsbMessageDialog.ViewSettings BuildDialogOptionsFromItems(DateTime date, List<EfrsbMessageDialog.ViewSettings.AdditionalDataInfo> items)
        {
            EfrsbMessageDialog.ViewSettings settings = new EfrsbMessageDialog.ViewSettings(date);
            settings.AdditionalDataInfos = items;
            settings.StatisticCode = 50;
            settings.InstructionId = Interop.Instruction.InstructionUrlIds.EfrsbMessage;
            return settings;
        }

        /// <summary>
        /// Needs at least one creditor row and one registry row, otherwise returns null. The result
        /// always has exactly two entries: the first creditor's contact name (via
        /// DescribeFirstMeeting) and the first registry row's amount.
        /// </summary>
        private static List<EfrsbMessageDialog.ViewSettings.AdditionalDataInfo> BuildAdditionalDataInfos(CreditorRegistryDataSet notice)
        {
            if ((notice == null) || (!notice.Creditors.Any<CreditorRegistryDataSet.CreditorRow>() || !notice.Registries.Any<CreditorRegistryDataSet.CreditorRegistryRow>()))
            {
                return null;
            }
            return new List<EfrsbMessageDialog.ViewSettings.AdditionalDataInfo>() { new EfrsbMessageDialog.ViewSettings.AdditionalDataInfo() { DisplayName=StringTable.NoticeCreditorCaption(), DisplayValue=DescribeFirstMeeting(notice) }, new EfrsbMessageDialog.ViewSettings.AdditionalDataInfo() { DisplayName=StringTable.NoticeAmountCaption(), DisplayValue=DescribeNoticeAmount(notice) } };
        }

        /// <summary>
        /// Reads only the first registry row. When its Kind column is null no suffix is passed,
        /// otherwise Title2 is appended after the amount.
        /// </summary>
        private static string DescribeNoticeAmount(CreditorRegistryDataSet notice)
        {
            if ((notice == null) || !notice.Registries.Any<CreditorRegistryDataSet.CreditorRegistryRow>())
            {
                return null;
            }
            CreditorRegistryDataSet.CreditorRegistryRow item = notice.Registries.FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
            string str = item.IsKindNull() ? null : item.Title2;
            // Fee2 is formatted by FormatAmount; a null str leaves just the formatted amount.
            return FormatAmount(item.Fee2, str);
        }

        /// <summary>
        /// The amount is always formatted with the AmountFormat pattern. A non-empty kind is
        /// appended after a separator string, so "amount + separator + kind"; null or empty kind
        /// gives the bare formatted amount.
        /// </summary>
        public static string FormatAmount(decimal amount, string kind)
        {
            string str = string.Format(StringTable.AmountFormat(), amount);
            if (!string.IsNullOrEmpty(kind))
            {
                str = str + StringTable.LocalText487() + kind;
            }
            return str;
        }

        public static string FormatGuid(Guid id)
        {
            return string.Format(StringTable.GuidFormat(), id);
        }

        public static string FormatIdentifier(Guid id)
        {
            return string.Format(StringTable.IdentifierFormat(), id);
        }

        public static void OpenUrl(string url)
        {
            Process.Start(url);
        }

        /// <summary>
        /// A null row means no message has been stored yet, so the header is derived from the
        /// procedure; otherwise the stored row is the source and the procedure only supplies the
        /// name and fallbacks.
        /// </summary>
        public static DecreeHeader CreateDemandMessage(EfrsbDemandDS.EfrsbDemandRow row, ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            if (row == null)
            {
                return CreateMessageFromDemand(procedure);
            }
            return CreateMessageFromRow(row, procedure);
        }

        /// <summary>
        /// Without a stored row the meeting header is derived from the meeting alone; with one, row
        /// values are used and then overridden by the meeting JSON.
        /// </summary>
        public static DecreeHeader CreateMeetingMessage(EfrsbDemandDS.EfrsbDemandRow row, CreditorMeetingTable.CreditorMeetingRow meeting, bool results)
        {
            if (row == null)
            {
                return CreateMeetingResult(meeting, results);
            }
            return CreateMeetingMessageFromRow(row, meeting, results);
        }

        /// <summary>
        /// The closing flag is used only when row is null. For a stored row,
        /// CreateNoticeMessageFromRow derives closing from the row's own message type instead.
        /// </summary>
        public static DecreeHeader CreateNoticeMessageWithFlag(EfrsbDemandDS.EfrsbDemandRow row, CreditorRegistryDataSet notice, bool closing)
        {
            if (row == null)
            {
                return CreateNoticeResult(notice, closing);
            }
            return CreateNoticeMessageFromRow(row, notice);
        }

        /// <summary>
        /// Builds a court decree header straight from the procedure. The decree kind comes from the
        /// procedure's kind through FindAssetType and MapProcedureKind.
        /// </summary>
        public static DecreeHeader CreateMessageFromDemand(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            DecreeHeader header = new DecreeHeader();
            CourtActKind decreeType = MapProcedureKind(RecordHelper.FindAssetType(procedure.ProcedureKindId, null));
            header.DebtorId = procedure.DebtorId;
            header.ManagementProcessId = procedure.IdentifierValue4;
            header.ProcedureName = DescribeDemand(procedure);
            header.MessageType = EfrsbMessageType.CourtDecree;
            header.DecreeType = decreeType;
            // Event name is built with Unspecified, so for a CourtDecree it is always the generic
            // court decree name, while MessageTypeName below uses the mapped decree kind.
            header.EventName = DescribeMessageType(header.MessageType, CourtActKind.Unspecified);
            // DateValue13 is used unless its column (Column36) is null, in which case DateValue1
            // serves as the occurrence date.
            header.NeedOccurrenceDate = new DateTime?(procedure.IsColumn36Null() ? procedure.DateValue1 : procedure.DateValue13);
            // Estimated date is the occurrence date plus 30 calendar days, e.g. 1 March gives 31
            // March.
            header.EstimatedDate = new DateTime?(AddThirtyDays(header.NeedOccurrenceDate.Value));
            header.EventToolTipText = FormatDatePeriod(header.NeedOccurrenceDate.Value, header.EstimatedDate.Value);
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            // Message number is taken only when the column is set and not empty; otherwise
            // MessageNumber keeps the header's initial value.
            if (!procedure.IsColumn32Null() && !string.IsNullOrEmpty(procedure.TextValue15))
            {
                header.MessageNumber = procedure.TextValue15;
            }
            // Column29 guards DateValue12; when it is null there is no publication date, so the
            // header returns without MessageDate.
            if (procedure.IsColumn29Null())
            {
                return header;
            }
            // A default DateTime is treated as "no date", so MessageDate stays unset rather than
            // holding 01.01.0001.
            if (procedure.DateValue12 != default(DateTime))
            {
                header.MessageDate = new DateTime?(procedure.DateValue12);
            }
            return header;
        }

        /// <summary>
        /// Unlike CreateMessageFromDemand, both enums and the occurrence date come from the caller,
        /// the event name uses the given decree kind, and no message number, date or GUID is
        /// filled.
        /// </summary>
        public static DecreeHeader CreateMessageWithTypes(ManagerProcedureDataSet.ManagerProcedureRow procedure, CourtActKind decreeType, EfrsbMessageType messageType, DateTime date)
        {
            DecreeHeader header = new DecreeHeader();
            header.DebtorId = procedure.DebtorId;
            header.ManagementProcessId = procedure.IdentifierValue4;
            header.ProcedureName = DescribeDemand(procedure);
            header.MessageType = messageType;
            header.DecreeType = decreeType;
            header.EventName = DescribeMessageType(header.MessageType, header.DecreeType);
            header.NeedOccurrenceDate = new DateTime?(date);
            header.EstimatedDate = new DateTime?(AddThirtyDays(header.NeedOccurrenceDate.Value));
            header.EventToolTipText = FormatDatePeriod(header.NeedOccurrenceDate.Value, header.EstimatedDate.Value);
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            return header;
        }

        /// <summary>
        /// Plain calendar days, not working days: 15 January gives 14 February. Meeting and notice
        /// deadlines use AddBusinessDays instead.
        /// </summary>
        public static DateTime AddThirtyDays(DateTime date)
        {
            return date.AddDays((double) 30);
        }

        /// <summary>
        /// Builds a meeting header with no stored row. The procedure is loaded by the meeting's
        /// procedure id and its first row is used; the meeting JSON supplies the publication number
        /// and date.
        /// </summary>
        public static DecreeHeader CreateMeetingResult(CreditorMeetingTable.CreditorMeetingRow meeting, bool results)
        {
            DecreeHeader header = new DecreeHeader();
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(meeting.ManagerProcedureId).ManagerProcedures.FirstOrDefault<ManagerProcedureDataSet.ManagerProcedureRow>();
            OBVEVO.Domain.CreditorMeetings.Meeting meetingData = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(meeting.MeetingJson);
            int stage = meeting.Stage;
            ProcedureStage meetingStage;
            // Enum.TryParse accepts any numeric string, so a stage number without a named member
            // still parses, and MapMeetingStatus then falls through to None.
            Enum.TryParse<ProcedureStage>(stage.ToString(), out meetingStage);
            header.DebtorId = procedure.DebtorId;
            header.ManagementProcessId = procedure.IdentifierValue4;
            header.ProcedureName = DescribeDemand(procedure);
            header.MessageType = MapMeetingStatus(meetingStage, results);
            header.DecreeType = CourtActKind.Unspecified;
            header.EventName = DescribeMessageType(header.MessageType, CourtActKind.Unspecified);
            // Must run before the tooltip line, which reads both dates through .Value; only the
            // meeting and results types set them.
            ApplyMessageDates(header, meeting, header.MessageType);
            header.EventToolTipText = FormatDatePeriod(header.NeedOccurrenceDate.Value, header.EstimatedDate.Value);
            // The meeting date is kept separately so the event text can show it, independent of
            // the deadline window.
            header.DateInEventName = new DateTime?(meeting.MeetingDate);
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            // The results flag picks which pair of JSON fields is published: results number and
            // date, or the meeting notice number and date.
            header.MessageNumber = results ? meetingData.ResultsNumberMessageEFRSB : meetingData.NumberMessageEFRSB;
            header.MessageDate = results ? meetingData.ResultsPublicationDateEFRSB : meetingData.PublicationDateEFRSB;
            return header;
        }

        /// <summary>
        /// Builds a registry notice header from the first creditor and first registry row. The
        /// procedure is looked up through the creditor's RecordId.
        /// </summary>
        public static DecreeHeader CreateNoticeResult(CreditorRegistryDataSet notice, bool closing)
        {
            CreditorRegistryDataSet.CreditorRow creditor = notice.Creditors.FirstOrDefault<CreditorRegistryDataSet.CreditorRow>();
            CreditorRegistryDataSet.CreditorRegistryRow item = notice.Registries.FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>();
            DecreeHeader header = new DecreeHeader();
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(creditor.RecordId).ManagerProcedures.FirstOrDefault<ManagerProcedureDataSet.ManagerProcedureRow>();
            header.DebtorId = procedure.DebtorId;
            header.ManagementProcessId = procedure.IdentifierValue4;
            header.ProcedureName = DescribeDemand(procedure);
            // The caller's closing flag selects between the closing notice and the ordinary
            // registry notice.
            header.MessageType = closing ? EfrsbMessageType.RegistryClosingNotice : EfrsbMessageType.RegistryNotice;
            header.DecreeType = CourtActKind.Unspecified;
            header.EventName = DescribeMessageType(header.MessageType, CourtActKind.Unspecified);
            // May leave both dates null when the registry row or its guarding column is missing;
            // FormatOptionalPeriod below handles a null start.
            ApplyNoticeDates(header, item, closing);
            // The tooltip falls back to the first creditor's contact name when no occurrence date
            // was set.
            header.EventToolTipText = FormatOptionalPeriod(header.NeedOccurrenceDate, header.EstimatedDate, DescribeFirstMeeting(notice));
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            return header;
        }

        /// <summary>
        /// Rebuilds a header from a stored demand row. Type, decree kind and both deadline dates
        /// come from the row's short columns and date columns, and the procedure only supplies the
        /// name and fallback values.
        /// </summary>
        public static DecreeHeader CreateMessageFromRow(EfrsbDemandDS.EfrsbDemandRow row, ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            DecreeHeader header = new DecreeHeader();
            short num = row.message_type;
            EfrsbMessageType messageType;
            // The stored short is turned to text and parsed back into the enum; a value with no
            // named member still parses to that number.
            Enum.TryParse<EfrsbMessageType>(num.ToString(), out messageType);
            num = row.message_arbitral_decree_type;
            CourtActKind decreeType;
            Enum.TryParse<CourtActKind>(num.ToString(), out decreeType);
            header.DebtorId = row.debtor_id;
            header.ManagementProcessId = row.manager_procedure_id;
            header.ProcedureName = DescribeDemand(procedure);
            header.MessageType = messageType;
            header.DecreeType = decreeType;
            header.EventName = DescribeMessageType(header.MessageType, header.DecreeType);
            header.NeedOccurrenceDate = new DateTime?(row.date_need_occurrence);
            header.EstimatedDate = new DateTime?(row.date_estimated);
            header.EventToolTipText = FormatDatePeriod(header.NeedOccurrenceDate.Value, header.EstimatedDate.Value);
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            // Termination and completion decrees use only the row's own number and date. All other
            // decree kinds fall back to the procedure's published number and date when the row has
            // none.
            switch (header.DecreeType)
            {
                case CourtActKind.TerminateProceedings:
                case CourtActKind.CompleteRestructuring:
                case CourtActKind.CompleteAssetSale:
                    {
                        // A null stored number becomes an empty string here; CopyMessageToRow
                        // writes empty back as null, so the round trip keeps the column null.
                        header.MessageNumber = row.Ismessage_numberNull() ? string.Empty : row.message_number;
                        if (!row.Ismessage_dateNull() && row.message_date != default(DateTime))
                        {
                            header.MessageDate = new DateTime?(row.message_date);
                        }
                        break;
                    }
                default:
                    {
                        if (!row.Ismessage_numberNull() && !string.IsNullOrEmpty(row.message_number))
                        {
                            header.MessageNumber = row.message_number;
                        }
                        // Fallback to the procedure's number applies only when the row gave none,
                        // and takes TextValue15 whenever its column is not null.
                        if (string.IsNullOrEmpty(header.MessageNumber) && !procedure.IsColumn32Null())
                        {
                            header.MessageNumber = procedure.TextValue15;
                        }
                        if (!row.Ismessage_dateNull() && row.message_date != default(DateTime))
                        {
                            header.MessageDate = new DateTime?(row.message_date);
                        }
                        // Same fallback for the date, taken from the procedure when the row has no
                        // usable date and Column29 is set.
                        if (!header.MessageDate.HasValue && !procedure.IsColumn29Null())
                        {
                            header.MessageDate = new DateTime?(procedure.DateValue12);
                        }
                        break;
                    }
            }
            // The GUID is stored as text after replacing one separator string with another, both
            // taken from StringTable.
            if (!row.Ismessage_efrsb_identityNull())
            {
                header.MessageGuidText = row.message_efrsb_identity.ToString().Replace(StringTable.GuidSeparator(), StringTable.GuidSeparatorReplacement());
            }
            return header;
        }

        /// <summary>
        /// Rebuilds a meeting header from a stored row, then lets the meeting JSON decide the
        /// published number and date. Row columns supply identity, types, item id and the stored
        /// deadline dates.
        /// </summary>
        public static DecreeHeader CreateMeetingMessageFromRow(EfrsbDemandDS.EfrsbDemandRow row, CreditorMeetingTable.CreditorMeetingRow meeting, bool results)
        {
            DecreeHeader header = new DecreeHeader();
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(meeting.ManagerProcedureId).ManagerProcedures.FirstOrDefault<ManagerProcedureDataSet.ManagerProcedureRow>();
            OBVEVO.Domain.CreditorMeetings.Meeting meetingData = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(meeting.MeetingJson);
            short num = row.message_type;
            Enum.TryParse<EfrsbMessageType>(num.ToString(), out EfrsbMessageType messageType);
            num = row.message_arbitral_decree_type;
            Enum.TryParse<CourtActKind>(num.ToString(), out CourtActKind decreeType);
            header.DebtorId = row.debtor_id;
            header.ManagementProcessId = row.manager_procedure_id;
            // ItemId is copied only when the column is set, so CopyMessageToRow can write it back
            // or null it.
            if (!row.Isitem_idNull())
            {
                header.ItemId = new Guid?(row.item_id);
            }
            header.ProcedureName = DescribeDemand(procedure);
            header.MessageType = messageType;
            header.DecreeType = decreeType;
            // Event name ignores the stored decree kind, since meeting event names depend only on
            // the message type.
            header.EventName = DescribeMessageType(header.MessageType, CourtActKind.Unspecified);
            header.NeedOccurrenceDate = new DateTime?(row.date_need_occurrence);
            header.EstimatedDate = new DateTime?(row.date_estimated);
            header.EventToolTipText = FormatDatePeriod(header.NeedOccurrenceDate.Value, header.EstimatedDate.Value);
            header.DateInEventName = new DateTime?(meeting.MeetingDate);
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            if (!row.Ismessage_numberNull() && !string.IsNullOrEmpty(row.message_number))
            {
                header.MessageNumber = row.message_number;
            }
            if (!row.Ismessage_dateNull() && row.message_date != default(DateTime))
            {
                header.MessageDate = new DateTime?(row.message_date);
            }
            // After these checks the JSON value always ends up in the header: if it equals the row
            // value nothing changes, otherwise it is assigned, even when it is null. For example,
            // row "12" with JSON "15" gives "15", and row "12" with JSON null gives null.
            if (results)
            {
                if (string.IsNullOrEmpty(header.MessageNumber) || header.MessageNumber != meetingData.ResultsNumberMessageEFRSB)
                {
                    header.MessageNumber = meetingData.ResultsNumberMessageEFRSB;
                }
                if (!header.MessageDate.HasValue || header.MessageDate != meetingData.ResultsPublicationDateEFRSB)
                {
                    header.MessageDate = meetingData.ResultsPublicationDateEFRSB;
                }
            }
            else
            {
                if (string.IsNullOrEmpty(header.MessageNumber) || header.MessageNumber != meetingData.NumberMessageEFRSB)
                {
                    header.MessageNumber = meetingData.NumberMessageEFRSB;
                }
                if (!header.MessageDate.HasValue || header.MessageDate != meetingData.PublicationDateEFRSB)
                {
                    header.MessageDate = meetingData.PublicationDateEFRSB;
                }
            }
            if (!row.Ismessage_efrsb_identityNull())
            {
                header.MessageGuidText = row.message_efrsb_identity.ToString().Replace(StringTable.GuidSeparator(), StringTable.GuidSeparatorReplacement());
            }
            return header;
        }

        /// <summary>
        /// Rebuilds a registry notice header from a stored row, but recomputes the deadline dates
        /// from the notice's first registry row instead of reading the row's stored dates.
        /// </summary>
        public static DecreeHeader CreateNoticeMessageFromRow(EfrsbDemandDS.EfrsbDemandRow row, CreditorRegistryDataSet notice)
        {
            DecreeHeader header = new DecreeHeader();
            short num = row.message_type;
            Enum.TryParse<EfrsbMessageType>(num.ToString(), out EfrsbMessageType messageType);
            num = row.message_arbitral_decree_type;
            Enum.TryParse<CourtActKind>(num.ToString(), out CourtActKind decreeType);
            header.DebtorId = row.debtor_id;
            header.ManagementProcessId = row.manager_procedure_id;
            if (!row.Isitem_idNull())
            {
                header.ItemId = new Guid?(row.item_id);
            }
            // The procedure is loaded by the row's procedure id and its first row is used, only to
            // build the procedure name.
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(row.manager_procedure_id).ManagerProcedures.FirstOrDefault<ManagerProcedureDataSet.ManagerProcedureRow>();
            header.ProcedureName = DescribeDemand(procedure);
            header.MessageType = messageType;
            header.DecreeType = decreeType;
            header.EventName = DescribeMessageType(header.MessageType, CourtActKind.Unspecified);
            // Closing is derived from the stored message type, so a stored RegistryClosingNotice
            // uses the closing date column.
            ApplyNoticeDates(header, notice.Registries.FirstOrDefault<CreditorRegistryDataSet.CreditorRegistryRow>(), messageType == EfrsbMessageType.RegistryClosingNotice);
            // If ApplyNoticeDates left the start null, the tooltip shows the first creditor's
            // contact name.
            header.EventToolTipText = FormatOptionalPeriod(header.NeedOccurrenceDate, header.EstimatedDate, DescribeFirstMeeting(notice));
            header.MessageTypeName = GetMessageTitle(header.MessageType, header.DecreeType);
            // Number and date come only from the row; there is no procedure fallback for notices.
            if (!row.Ismessage_numberNull() && !string.IsNullOrEmpty(row.message_number))
            {
                header.MessageNumber = row.message_number;
            }
            if (!row.Ismessage_dateNull() && row.message_date != default(DateTime))
            {
                header.MessageDate = new DateTime?(row.message_date);
            }
            if (!row.Ismessage_efrsb_identityNull())
            {
                header.MessageGuidText = row.message_efrsb_identity.ToString().Replace(StringTable.GuidSeparator(), StringTable.GuidSeparatorReplacement());
            }
            return header;
        }

        /// <summary>
        /// Writes a header back into a demand row, the inverse of the *FromRow builders. Empty
        /// strings, Guid.Empty and default dates are stored as database nulls rather than as
        /// values.
        /// </summary>
        public static void CopyMessageToRow(EfrsbDemandDS.EfrsbDemandRow row, DecreeHeader header)
        {
            row.manager_procedure_id = header.ManagementProcessId;
            row.debtor_id = header.DebtorId;
            // A Guid.Empty item id is treated as "no item" and nulls the column.
            if (header.ItemId.HasValue && header.ItemId.Value != default(Guid))
            {
                row.item_id = header.ItemId.Value;
            }
            else
            {
                row.Setitem_idNull();
            }
            // Enums are stored as short, so the *FromRow builders can parse them back into the
            // same values.
            row.message_type = (short)header.MessageType;
            row.message_arbitral_decree_type = (short)header.DecreeType;
            if (string.IsNullOrEmpty(header.MessageNumber))
            {
                row.Setmessage_numberNull();
            }
            else
            {
                row.message_number = header.MessageNumber;
            }
            if (header.MessageDate.HasValue && header.MessageDate.Value != default(DateTime))
            {
                row.message_date = header.MessageDate.Value;
            }
            else
            {
                row.Setmessage_dateNull();
            }
            // The GUID text must parse with Guid.TryParse; text that does not parse nulls the
            // identity column instead of failing.
            if (!string.IsNullOrEmpty(header.MessageGuidText) && Guid.TryParse(header.MessageGuidText, out Guid id))
            {
                row.message_efrsb_identity = id;
            }
            else
            {
                row.Setmessage_efrsb_identityNull();
            }
            if (header.NeedOccurrenceDate.HasValue && header.NeedOccurrenceDate.Value != default(DateTime))
            {
                row.date_need_occurrence = header.NeedOccurrenceDate.Value;
            }
            else
            {
                row.Setdate_need_occurrenceNull();
            }
            if (header.EstimatedDate.HasValue && header.EstimatedDate.Value != default(DateTime))
            {
                row.date_estimated = header.EstimatedDate.Value;
            }
            else
            {
                row.Setdate_estimatedNull();
            }
            // item_type is always derived from the message type, collapsing notice and results
            // variants into one item kind.
            row.item_type = (short)MapItemType(header.MessageType);
        }

        /// <summary>
        /// Translates a meeting stage and the results flag into a message type. Stage0 and Stage1
        /// both map to the creditors meeting pair; any other stage gives None, which
        /// ApplyMessageDates leaves undated.
        /// </summary>
        public static EfrsbMessageType MapMeetingStatus(ProcedureStage stage, bool results)
        {
            switch (stage)
            {
                case ProcedureStage.Stage0:
                    {
                        if (!results)
                        {
                            return EfrsbMessageType.CreditorsMeeting;
                        }
                        return EfrsbMessageType.CreditorsMeetingResults;
                    }
                case ProcedureStage.Stage1:
                    {
                        if (!results)
                        {
                            return EfrsbMessageType.CreditorsMeeting;
                        }
                        return EfrsbMessageType.CreditorsMeetingResults;
                    }
                case ProcedureStage.Stage2:
                    {
                        if (!results)
                        {
                            return EfrsbMessageType.WorkersMeeting;
                        }
                        return EfrsbMessageType.WorkersMeetingResults;
                    }
                case ProcedureStage.Stage3:
                    {
                        if (!results)
                        {
                            return EfrsbMessageType.CommitteeMeeting;
                        }
                        return EfrsbMessageType.CommitteeMeetingResults;
                    }
                case ProcedureStage.Stage4:
                    {
                        if (!results)
                        {
                            return EfrsbMessageType.ParticipantsMeeting;
                        }
                        return EfrsbMessageType.ParticipantsMeetingResults;
                    }
            }
            return EfrsbMessageType.None;
        }

        /// <summary>
        /// Each meeting notice and its results share one item type, and both registry notices share
        /// RegistryNotice. For example WorkersMeetingResults gives WorkersMeeting, and None or any
        /// unlisted type gives Other.
        /// </summary>
        public static ItemType MapItemType(EfrsbMessageType messageType)
        {
            switch (messageType)
            {
                case EfrsbMessageType.CourtDecree:
                    {
                        return ItemType.CourtDecree;
                    }
                case EfrsbMessageType.CreditorsMeetingResults:
                case EfrsbMessageType.CreditorsMeeting:
                    {
                        return ItemType.CreditorsMeeting;
                    }
                case EfrsbMessageType.WorkersMeetingResults:
                case EfrsbMessageType.WorkersMeeting:
                    {
                        return ItemType.WorkersMeeting;
                    }
                case EfrsbMessageType.CommitteeMeetingResults:
                case EfrsbMessageType.CommitteeMeeting:
                    {
                        return ItemType.CommitteeMeeting;
                    }
                case EfrsbMessageType.ParticipantsMeetingResults:
                case EfrsbMessageType.ParticipantsMeeting:
                    {
                        return ItemType.ParticipantsMeeting;
                    }
                case EfrsbMessageType.RegistryNotice:
                case EfrsbMessageType.RegistryClosingNotice:
                    {
                        return ItemType.RegistryNotice;
                    }
            }
            return ItemType.Other;
        }

        /// <summary>
        /// Returns the procedure label: the debtor's display name combined with the case number
        /// through ProcedureNameFormat. If no debtor row is found, the name part is empty but the
        /// case number is still formatted.
        /// </summary>
        public static string DescribeDemand(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            string str = string.Empty;
            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorDefault(procedure.DebtorId).Debtors.FirstOrDefault<DebtorTable.DebtorRow>();
            if (debtor != null)
            {
                // For joint property procedure kinds the debtor is shown as initials built from
                // first, middle and last name; otherwise the full name with abbreviations
                // expanded.
                if (RecordHelper.IsJointProperty(procedure.ProcedureKindId))
                {
                    string lastName = debtor.IsLastNameNull() ? string.Empty : debtor.LastName?.Trim();
                    // When the last name starts with the individual prefix, its first three
                    // characters are dropped before building the initials, and the prefix is put
                    // back in front of the result.
                    bool prefixed = lastName.StartsWith(StringTable.IndividualPrefix());
                    if (prefixed)
                    {
                        lastName = lastName.Substring(3);
                    }
                    string firstName = debtor.IsFirstNameNull() ? string.Empty : debtor.FirstName?.Trim();
                    string middleName = debtor.IsMiddleNameNull() ? string.Empty : debtor.MiddleName?.Trim();
                    str = TextUtils.FormatNameInitials(firstName, middleName, lastName);
                    if (prefixed)
                    {
                        str = string.Format(StringTable.IndividualPrefix() + str);
                    }
                }
                else
                {
                    str = TextUtils.ExpandAbbreviations(debtor.Name);
                }
            }
            return string.Format(StringTable.ProcedureNameFormat(), str, procedure.CaseNumber);
        }

        /// <summary>
        /// Meeting notices and their results share one event name. For a court decree, the name
        /// depends on the decree kind, and kinds not listed (such as introducing observation) give
        /// an empty string.
        /// </summary>
        public static string DescribeMessageType(EfrsbMessageType messageType, CourtActKind decreeType = CourtActKind.Unspecified)
        {
            switch (messageType)
            {
                case EfrsbMessageType.CourtDecree:
                    {
                        switch (decreeType)
                        {
                            case CourtActKind.TerminateProceedings:
                            {
                                return StringTable.TerminationEventName();
                            }
                            case CourtActKind.Unspecified:
                            case CourtActKind.IndividualAssetSale:
                            {
                                return StringTable.CourtDecreeEventName();
                            }
                            case CourtActKind.CompleteRestructuring:
                            case CourtActKind.CompleteAssetSale:
                            {
                                return StringTable.CompletionEventName();
                            }
                        }
                        return string.Empty;
                    }
                case EfrsbMessageType.CreditorsMeetingResults:
                case EfrsbMessageType.CreditorsMeeting:
                    {
                        return StringTable.CreditorsMeetingEventName();
                    }
                case EfrsbMessageType.WorkersMeetingResults:
                case EfrsbMessageType.WorkersMeeting:
                    {
                        return StringTable.WorkersMeetingEventName();
                    }
                case EfrsbMessageType.CommitteeMeetingResults:
                case EfrsbMessageType.CommitteeMeeting:
                    {
                        return StringTable.CommitteeMeetingEventName();
                    }
                case EfrsbMessageType.ParticipantsMeetingResults:
                case EfrsbMessageType.ParticipantsMeeting:
                    {
                        return StringTable.ParticipantsMeetingEventName();
                    }
                case EfrsbMessageType.RegistryNotice:
                    {
                        return StringTable.RegistryNoticeEventName();
                    }
                case EfrsbMessageType.RegistryClosingNotice:
                    {
                        return StringTable.RegistryClosingNoticeEventName();
                    }
            }
            return string.Empty;
        }

        /// <summary>
        /// Both dates are formatted with the same DateFormat pattern and inserted into
        /// DatePeriodFormat as the start and end.
        /// </summary>
        public static string FormatDatePeriod(DateTime start, DateTime end)
        {
            return string.Format(StringTable.DatePeriodFormat(), start.ToString(StringTable.DateFormat()), end.ToString(StringTable.DateFormat()));
        }

        /// <summary>
        /// With no start date the given text is wrapped in the open period prefix and suffix. With
        /// a start, end must also have a value or end.Value throws; ApplyNoticeDates always sets
        /// both together.
        /// </summary>
        public static string FormatOptionalPeriod(DateTime? start, DateTime? end, string text)
        {
            if (!start.HasValue)
            {
                return StringTable.OpenPeriodPrefix() + text + StringTable.OpenPeriodSuffix();
            }
            return string.Format(StringTable.PeriodRangeFormat(), start.Value, end.Value) + StringTable.PeriodRangeSuffix();
        }

        /// <summary>
        /// Returns the contact name of the first creditor in the notice, or an empty string when
        /// the notice or its creditors are missing.
        /// </summary>
        public static string DescribeFirstMeeting(CreditorRegistryDataSet notice)
        {
            return DescribeMeeting((notice != null) ? notice.Creditors.FirstOrDefault<CreditorRegistryDataSet.CreditorRow>() : null);
        }

        /// <summary>
        /// Loads the creditor's contact by ContactId and uses the first contact row found.
        /// </summary>
        public static string DescribeMeeting(CreditorRegistryDataSet.CreditorRow creditor)
        {
            if (creditor == null)
            {
                return string.Empty;
            }
            return DescribeParty(AddressRepository.LoadByKey(creditor.ContactId, null, null).Contacts.FirstOrDefault<BankContactCollection.ContactRow>());
        }

        /// <summary>
        /// Prefers the full name, then the short name; a null contact or two empty names give an
        /// empty string.
        /// </summary>
        public static string DescribeParty(BankContactCollection.ContactRow contact)
        {
            if (contact == null)
            {
                return string.Empty;
            }
            if (!string.IsNullOrEmpty(contact?.FullName))
            {
                return contact.FullName;
            }
            if (!string.IsNullOrEmpty(contact?.ShortName))
            {
                return contact.ShortName;
            }
            return string.Empty;
        }

        /// <summary>
        /// A new PeriodCalendar is built for the current configuration's active folder on every
        /// call, and the date shift is delegated to its AddDays2.
        /// </summary>
        public static DateTime AddBusinessDays(DateTime date, int days)
        {
            PeriodCalendar calendar = new PeriodCalendar(AppConfig.Current().ActiveFolder());
            return calendar.AddDays2(date, days);
        }

        /// <summary>
        /// Groups ownership types into the court act that opens the procedure: supervision kinds to
        /// observation, primary, secondary and liquidation kinds to liquidation, and so on. Any
        /// unlisted type gives Unspecified, for which GetMessageTitle returns an empty string.
        /// </summary>
        public static CourtActKind MapProcedureKind(RecordHelper.OwnershipType2 kind)
        {
            switch (kind)
            {
                case RecordHelper.OwnershipType2.Supervision:
                case RecordHelper.OwnershipType2.SupervisionSimplified:
                    {
                        return CourtActKind.IntroduceObservation;
                    }
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.LiquidationSimplified:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.LiquidationAbsent:
                    {
                        return CourtActKind.DeclareLiquidation;
                    }
                case RecordHelper.OwnershipType2.ExternalManagement:
                case RecordHelper.OwnershipType2.ExternalManagementSimplified:
                    {
                        return CourtActKind.IntroduceExternalManagement;
                    }
                case RecordHelper.OwnershipType2.Restructuring:
                    {
                        return CourtActKind.IndividualRestructuring;
                    }
                case RecordHelper.OwnershipType2.AssetSale:
                case RecordHelper.OwnershipType2.AssetSaleSimplified:
                    {
                        return CourtActKind.IndividualAssetSale;
                    }
            }
            return CourtActKind.Unspecified;
        }

        /// <summary>
        /// Sets the deadline window from the meeting date. Results start on the meeting day and end
        /// five calendar steps later via AddBusinessDays. Notices end the day before the meeting
        /// and start 43 days before that: a meeting on 20 June gives 19 June and 7 May. Other
        /// message types leave the header's dates untouched.
        /// </summary>
        public static void ApplyMessageDates(DecreeHeader header, CreditorMeetingTable.CreditorMeetingRow meeting, EfrsbMessageType messageType)
        {
            switch (messageType)
            {
                case EfrsbMessageType.CreditorsMeetingResults:
                case EfrsbMessageType.WorkersMeetingResults:
                case EfrsbMessageType.CommitteeMeetingResults:
                case EfrsbMessageType.ParticipantsMeetingResults:
                    {
                        header.NeedOccurrenceDate = new DateTime?(meeting.MeetingDate);
                        header.EstimatedDate = new DateTime?(AddBusinessDays(header.NeedOccurrenceDate.Value, 5));
                        break;
                    }
                case EfrsbMessageType.CreditorsMeeting:
                case EfrsbMessageType.WorkersMeeting:
                case EfrsbMessageType.CommitteeMeeting:
                case EfrsbMessageType.ParticipantsMeeting:
                    {
                        header.EstimatedDate = new DateTime?(meeting.MeetingDate.AddDays((double)-1));
                        header.NeedOccurrenceDate = new DateTime?(header.EstimatedDate.Value.AddDays((double)-43));
                        break;
                    }
            }
        }

        /// <summary>
        /// Sets the occurrence date from the registry row and the estimated date five days later
        /// via AddBusinessDays. A null row, or a null guarding column, leaves both dates unset.
        /// </summary>
        public static void ApplyNoticeDates(DecreeHeader header, CreditorRegistryDataSet.CreditorRegistryRow item, bool closing)
        {
            if (item == null)
            {
                return;
            }
            // Closing notices use StartDate2, guarded by the Title column; ordinary notices use
            // CreatedDate, guarded by Column51.
            if (closing)
            {
                if (item.IsTitleNull())
                {
                    return;
                }
                header.NeedOccurrenceDate = new DateTime?(item.StartDate2);
            }
            else
            {
                if (item.IsColumn51Null())
                {
                    return;
                }
                header.NeedOccurrenceDate = new DateTime?(item.CreatedDate);
            }
            header.EstimatedDate = new DateTime?(AddBusinessDays(header.NeedOccurrenceDate.Value, 5));
        }

        /// <summary>
        /// Unlike DescribeMessageType, every court decree kind and every meeting and results type
        /// has its own title here. Unlisted decree kinds and message types give an empty string.
        /// </summary>
        public static string GetMessageTitle(EfrsbMessageType messageType, CourtActKind decreeType)
        {
            switch (messageType)
            {
                case EfrsbMessageType.CourtDecree:
                {
                    switch (decreeType)
                    {
                        case CourtActKind.IntroduceObservation:
                            return StringTable.ObservationTitle();
                        case CourtActKind.IntroduceExternalManagement:
                            return StringTable.ExternalManagementTitle();
                        case CourtActKind.DeclareLiquidation:
                            return StringTable.LiquidationTitle();
                        case CourtActKind.IndividualRestructuring:
                            return StringTable.RestructuringTitle();
                        case CourtActKind.IndividualAssetSale:
                            return StringTable.AssetSaleTitle();
                        case CourtActKind.TerminateProceedings:
                            return StringTable.TerminationTitle();
                        case CourtActKind.CompleteRestructuring:
                            return StringTable.RestructuringCompletionTitle();
                        case CourtActKind.CompleteAssetSale:
                            return StringTable.AssetSaleCompletionTitle();
                        default:
                            return string.Empty;
                    }
                }
                case EfrsbMessageType.CreditorsMeeting:
                    return StringTable.LocalText616();
                case EfrsbMessageType.CreditorsMeetingResults:
                    return StringTable.CreditorsMeetingResultsTitle();
                case EfrsbMessageType.WorkersMeeting:
                    return StringTable.LocalText618();
                case EfrsbMessageType.WorkersMeetingResults:
                    return StringTable.LocalText619();
                case EfrsbMessageType.CommitteeMeeting:
                    return StringTable.LocalText620();
                case EfrsbMessageType.CommitteeMeetingResults:
                    return StringTable.LocalText621();
                case EfrsbMessageType.ParticipantsMeeting:
                    return StringTable.LocalText622();
                case EfrsbMessageType.ParticipantsMeetingResults:
                    return StringTable.LocalText623();
                case EfrsbMessageType.RegistryNotice:
                    return StringTable.RegistryNoticeTitle();
                case EfrsbMessageType.RegistryClosingNotice:
                    return StringTable.RegistryClosingNoticeTitle();
                default:
                    return string.Empty; 
            }
        }

        /// <summary>
        /// Appends the number part, then the date part, each only when present, and wraps the
        /// result in PublishedMessageFormat. With neither present it returns NotPublishedText. For
        /// example, number "123" and a default date give only the number part inside the published
        /// format.
        /// </summary>
        public static string BuildDescription(string number, DateTime date)
        {
            global::System.Text.StringBuilder stringBuilder = new global::System.Text.StringBuilder();
            if (!string.IsNullOrEmpty(number))
            {
                stringBuilder.AppendFormat(StringTable.MessageNumberFormat(), number);
            }
            if (date != default(DateTime))
            {
                stringBuilder.AppendFormat(StringTable.MessageDateFormat(), date.ToString(StringTable.DateFormat()));
            }
            if (stringBuilder.Length > 0)
            {
                return string.Format(StringTable.PublishedMessageFormat(), stringBuilder.ToString());
            }
            return StringTable.NotPublishedText();
        }

        /// <summary>
        /// A null row, or one with no number and no date, gives the not-published text. An empty
        /// stored number counts as missing.
        /// </summary>
        public static string DescribeRowDemand(EfrsbDemandDS.EfrsbDemandRow row)
        {
            if (row == null)
            {
                return BuildDescription(null, default(DateTime));
            }
            string number =
                                    row.Ismessage_numberNull()
                                    || string.IsNullOrEmpty(row.message_number)
                                        ? null
                                        : row.message_number;
            // A null date column becomes default(DateTime), which BuildDescription skips.
            DateTime date =
                row.Ismessage_dateNull()
                    ? default(DateTime)
                    : row.message_date;
            return BuildDescription(number, date);
        }


        /// <summary>
        /// Uses the same procedure columns as CreateMessageFromDemand (TextValue15 guarded by
        /// Column32, DateValue12 guarded by Column29), so the status text matches what that builder
        /// puts in the header.
        /// </summary>
        public static string DescribeDemandDates(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            if (procedure == null)
            {
                return BuildDescription(null, default(DateTime));
            }
            string number =
                                        procedure.IsColumn32Null()
                                        || string.IsNullOrEmpty(procedure.TextValue15)
                                            ? null
                                            : procedure.TextValue15;
            DateTime date =
                procedure.IsColumn29Null()
                    ? default(DateTime)
                    : procedure.DateValue12;
            return BuildDescription(number, date);
        }



        /// <summary>
        /// Status text for a meeting's EFRSB publication, read from the meeting JSON. Null
        /// meetings, missing data or empty JSON give the not-published text without deserializing.
        /// </summary>
        public static string DescribeMeetingNumber(CreditorMeetingTable.CreditorMeetingRow meeting, bool results)
        {
            if (meeting == null || meeting.IsMeetingDataNull() || string.IsNullOrEmpty(meeting.MeetingJson))
            {
                return BuildDescription(null, default(DateTime));
            }
            OBVEVO.Domain.CreditorMeetings.Meeting meetingData =
                Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(meeting.MeetingJson);
            string number;
            DateTime? publicationDate;
            DateTime date;
            // The results flag picks the results fields or the notice fields. A null publication
            // date becomes default(DateTime) and is left out of the text.
            if (results)
            {
                number = 
                    string.IsNullOrEmpty(meetingData.ResultsNumberMessageEFRSB) ?
                        null :
                        meetingData.ResultsNumberMessageEFRSB;
                publicationDate = meetingData.ResultsPublicationDateEFRSB;
                date = publicationDate.GetValueOrDefault();
            }
            else
            {
                number =
                    string.IsNullOrEmpty(meetingData.NumberMessageEFRSB) ?
                        null :
                        meetingData.NumberMessageEFRSB;
                publicationDate = meetingData.PublicationDateEFRSB;
                date = publicationDate.GetValueOrDefault();
            }
            return BuildDescription(number, date);
        }

        /// <summary>
        /// Like BuildDescription, but the text also names whether it is the results or the notice.
        /// The StringBuilder is passed as a format argument, so its ToString content is inserted.
        /// </summary>
        public static string BuildMessageText(string number, DateTime date, bool results)
        {
            global::System.Text.StringBuilder stringBuilder = new global::System.Text.StringBuilder();
            if (!string.IsNullOrEmpty(number))
            {
                stringBuilder.AppendFormat(StringTable.MessageNumberFormat(), number);
            }
            if (date != default(DateTime))
            {
                stringBuilder.AppendFormat(StringTable.MessageDateFormat(), date.ToString(StringTable.DateFormat()));
            }
            string kind = results ? StringTable.ResultsText() : StringTable.NoticeText();
            if (stringBuilder.Length > 0)
            {
                return string.Format(StringTable.PublishedMeetingMessageFormat(), kind, stringBuilder);
            }

            // When nothing is published, the text is assembled from a prefix, a word chosen by the
            // results flag, a separator and the same kind text.
            return StringTable.NotPublishedPrefix() + (results ? StringTable.LocalText610() : StringTable.NoticeWord()) + StringTable.WordSeparator() + kind;
        }
    }
}
