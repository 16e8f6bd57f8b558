/*
 * Builds the text shown for a calendar appointment from the debtor row and the stored meeting or
 * trade info. BuildDescription picks a builder by appointment type. Each builder looks its info up
 * by turning the appointment's RefID GUID into an int, writes a localized header line and the
 * debtor's display name, then may add a message number with its URL and the case number with a
 * link built from the configured base path. With no debtor row, or for any other type, the
 * appointment's own Description is returned unchanged.
 */
using System;
using System.Linq;
using System.Text;
using OBVEVO.Domain.Efrsb;
using AmaCore;
using App.Resources;
using AppointmentSync;
using DataAccess;

namespace App.Appointments
{
    /// <summary>
    /// Рабочие элементы записей в календаре.
    /// </summary>
    internal class AppointmentText
    {
        /// <summary>
        /// Описание для рабочих элементов.
        /// </summary>
        /// <param name="appointment">Запись.</param>
        /// <param name="contract">Должник.</param>
        /// <returns>Описание.</returns>
        public static string BuildDescription(GARTARO.Domain.Appointment appointment, DataSync.DebtorTable.DebtorRow contract)
        {
            // A null debtor row skips all formatting, because both builders need it for the
            // display name.
            if (contract == null)
            {
                return appointment.Description;
            }
            // Types not listed here fall through to the plain Description returned below.
            switch ((GARTARO.Domain.AppointmentType)appointment.Type)
            {
                case GARTARO.Domain.AppointmentType.EfrsbTrade:
                    return GetEfrsbTradeDescription(appointment, contract);
                case GARTARO.Domain.AppointmentType.EfrsbCreditorMeeting:
                case GARTARO.Domain.AppointmentType.EfrsbCommitteeMeeting:
                case GARTARO.Domain.AppointmentType.EfrsbWorkerMeeting:
                case GARTARO.Domain.AppointmentType.EfrsbParticipantsBuildingMeeting:
                    return GetEfrsbMeetingDescription(appointment, contract);
            }
            return appointment.Description;
        }
        /// <summary>
        /// Joins the configured FolderPath, with trailing slashes trimmed, to the percent-encoded
        /// case number using exactly one slash. For example, base "base/" and case "A40-1/20" give
        /// "base/A40-1%2F20", since EscapeDataString also encodes the slash inside the case number.
        /// </summary>
        private static string EscapeUrl(string casenumber)
        {
            string efrsbBaseUrl = AppConfig.GetInstance().FolderPath.TrimEnd('/');
            return string.Format("{0}/{1}", efrsbBaseUrl, Uri.EscapeDataString(casenumber));
        }
        private static string GetEfrsbMeetingDescription(GARTARO.Domain.Appointment appointment, DataSync.DebtorTable.DebtorRow contract)
        {
            StringBuilder text = new StringBuilder();
            // If no meeting info is found, the result is an empty string, not the header and name.
            // The trade builder behaves differently and still writes those.
            var meetingInfo = EfrsbMessageStore.LoadMeetingInfo(CommonHelpers.GuidToInt(appointment.RefID), null);
            if (meetingInfo == null)
            {
                return string.Empty;
            }
            string basicInformation = DebtorRepository.GetDebtorDisplayName(contract);
            // The header depends on the type. Creditor and worker meetings switch to absentee
            // wording when IsAbsentForm is set. The default branch only leaves the header out,
            // because BuildDescription routes just these four types here.
            switch ((GARTARO.Domain.AppointmentType)appointment.Type)
            {
                case GARTARO.Domain.AppointmentType.EfrsbCreditorMeeting:
                    if (meetingInfo.IsAbsentForm)
                    {
                        text.AppendLine(StringTable.WAEfrsbAbsentees());
                    }
                    else
                    {
                        text.AppendLine(StringTable.WAEfrsbCreditorMeeting());
                    }
                    break;
                case GARTARO.Domain.AppointmentType.EfrsbCommitteeMeeting:
                    text.AppendLine(StringTable.WAEfrsbCommitteeMeeting());
                    break;
                case GARTARO.Domain.AppointmentType.EfrsbWorkerMeeting:
                    if (meetingInfo.IsAbsentForm)
                    {
                        text.AppendLine(StringTable.WAEfrsbAbsenteesWorker());
                    }
                    else
                    {
                        text.AppendLine(StringTable.WAEfrsbWorkerMeeting());
                    }
                    break;
                case GARTARO.Domain.AppointmentType.EfrsbParticipantsBuildingMeeting:
                    text.AppendLine(StringTable.WAEfrsbParticipantsBuilding());
                    break;
                default:
                    break;
            }
            // The name is appended without a line break, so each block that follows starts with
            // its own line breaks.
            text.Append(basicInformation);
            // The message URL is written only when a message number exists, each after a blank
            // line.
            if (!string.IsNullOrEmpty(meetingInfo.MessageNumber))
            {
                text.AppendLine();
                text.AppendLine();
                text.AppendFormat(StringTable.WAEfrsbCreditorMeetingNumber(), meetingInfo.MessageNumber);
                if (!string.IsNullOrEmpty(meetingInfo.EfrsbUrl))
                {
                    text.AppendLine();
                    text.Append(meetingInfo.EfrsbUrl);
                }
            }
            // The case-number block does not depend on the message number and always ends with the
            // escaped link.
            if (!string.IsNullOrEmpty(appointment.Casenumber))
            {
                text.AppendLine();
                text.AppendLine();
                text.AppendFormat(StringTable.WACaseNumber(), appointment.Casenumber);
                text.AppendLine();
                text.Append(EscapeUrl(appointment.Casenumber));
            }
            return text.ToString();
        }
        private static string GetEfrsbTradeDescription(GARTARO.Domain.Appointment appointment, DataSync.DebtorTable.DebtorRow contract)
        {
            string basicInformation = DebtorRepository.GetDebtorDisplayName(contract);
            // Trade info may be null. Then the text is only the header and the debtor name.
            var tradeInfo = EfrsbMessageStore.LoadTradeInfo(CommonHelpers.GuidToInt(appointment.RefID), null);
            StringBuilder text = new StringBuilder();
            text.AppendLine(StringTable.WAEfrsbTrade());
            text.Append(basicInformation);
            if (tradeInfo != null)
            {
                if (!string.IsNullOrEmpty(tradeInfo.TradeType))
                {
                    text.AppendLine();
                    text.AppendFormat(StringTable.WAEfrsbTradeType(), tradeInfo.TradeType);
                }
                if (!string.IsNullOrEmpty(tradeInfo.TradeSite))
                {
                    text.AppendLine();
                    text.AppendFormat(StringTable.WAEfrsbTradeSite(), tradeInfo.TradeSite);
                }
                // Unlike meetings, the number is shown only when both the number and the URL are
                // present. It reuses the meeting-number format string.
                if (!string.IsNullOrEmpty(tradeInfo.MessageNumber) && !string.IsNullOrEmpty(tradeInfo.EfrsbUrl))
                {
                    text.AppendLine();
                    text.AppendLine();
                    text.AppendFormat(StringTable.WAEfrsbCreditorMeetingNumber(), tradeInfo.MessageNumber);
                    text.AppendLine();
                    text.Append(tradeInfo.EfrsbUrl);
                }
                // This check sits inside the tradeInfo null check, so missing trade info also
                // hides the case number. It uses the trade-specific case-number format.
                if (!string.IsNullOrEmpty(appointment.Casenumber))
                {
                    text.AppendLine();
                    text.AppendLine();
                    text.AppendFormat(StringTable.WATradeCaseNumber(), appointment.Casenumber);
                    text.AppendLine();
                    string escapeUrl = EscapeUrl(appointment.Casenumber);
                    text.Append(escapeUrl);
                }
            }
            return text.ToString();
        }
    }
}
