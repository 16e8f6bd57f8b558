/*
 * Builds, loads and saves the data model that the EFRSB message form edits, and produces the
 * labels, tooltips, links and date windows that go with it. There are three kinds of source: a
 * manager procedure, a meeting row whose JSON holds the published message number and date, and a
 * creditor registry with its claims. Each GetDataFromRowOrNew overload picks a path. With no
 * stored demand row it builds a fresh model from the source; otherwise it reads the demand row
 * back and fills gaps from the source. OpenFormDataAboutMessageEfrsb shows the form on a model.
 * SetDataInRowFromDataEfrsbModel writes the edited model back into a demand row. The static lookup
 * methods map message types, decree types and procedure types to one another and to display text.
 */
using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.AutomationEFRSB.Forms;
using static GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb;
using GARTARO.AutomationEFRSB.Models;
using GARTARO.EFRSB.DB.Models;
using GARTARO.EFRSB.DB.Datasets;
using Interop.Elrolor.Model;
using Interop.Instruction;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.Interfaces;
using OBVEVO.SharpUtils.Actions;
using System;
using System.Collections.Generic;

using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace GARTARO.AutomationEFRSB.Controllers
{
    /// <summary>
    /// Holds only static members and no instance state. Every method works on the rows and models
    /// passed in, plus the BO lookups it calls for the procedure, debtor and contact.
    /// </summary>
    public class DataAboutMessageEfrsbController
    {
        /// <summary>
        /// Calendar days added to a procedure's start date to close its search window. For example,
        /// a start on day D gives an estimated date of D + 30.
        /// </summary>
        public const byte PROCEDURE_START_DATE_PERIOD = 30;
        /// <summary>
        /// Calendar days, negative, counted back from a meeting's estimated date to open its search
        /// window. See SetDatesByAssembly for how it combines with the one-day offset.
        /// </summary>
        public const short MEETING_DATE_PERIOD = -43;
        /// <summary>
        /// Working-day period passed to the work calendar when estimating the end of a window for
        /// meeting results and creditor claims.
        /// </summary>
        public const byte FIVE_WORKING_DAYS = 5;
        /// <summary>
        /// Extra form height set by both settings builders so the form can show its additional
        /// label/value rows.
        /// </summary>
        private const int ADDITIONAL_FORM_HEIGHT_FOR_CREDITOR_CLAIM = 50;

        /// <summary>
        /// Shows the form modally on the given model. It returns the form's edited data only when
        /// the dialog closes with OK; Cancel or any other result gives null.
        /// </summary>
        public static DataAboutMessageEfrsbModel OpenFormDataAboutMessageEfrsb(
            DataAboutMessageEfrsbModel dataEfrsb,
            IEfrsbPostMessage efrsbPostMessage,
            FormDataAboutMessageEfrsbSetting settings = null,
            IWin32Window owner = null)
        {
            // The form is disposed when the using block ends. GetDataInfo must therefore be read
            // inside the block, before disposal.
            using (FormDataAboutMessageEfrsb formDataAboutMessageEfrsb = new FormDataAboutMessageEfrsb(dataEfrsb, efrsbPostMessage, settings))
            {
                if (formDataAboutMessageEfrsb.ShowDialog(owner) == DialogResult.OK)
                {
                    return formDataAboutMessageEfrsb.GetDataInfo;
                }
            }
            return null;
        }

        /// <summary>
        /// Builds the creditor-claim settings. AdditionDataInfos is null when the registry is null
        /// or has no registry or claim rows, so the form then gets no extra rows.
        /// </summary>
        public static FormDataAboutMessageEfrsbSetting GetFormSettingsByCreditorClaim(
            DateTime maxSupportDate,
            CreditorRegistryDS registryDS)
        {
            return new FormDataAboutMessageEfrsbSetting(maxSupportDate)
            {
                AdditionDataInfos = GetAdditionDataInfosForCreditorClaim(registryDS),
                AdditionalFormHeight = ADDITIONAL_FORM_HEIGHT_FOR_CREDITOR_CLAIM,
                InstructionNumber = InstructionUrlIds.PKIN029
            };
        }

        /// <summary>
        /// Same settings as the creditor-claim variant, but with a caller-supplied list of extra
        /// rows in place of the list built from a registry.
        /// </summary>
        public static FormDataAboutMessageEfrsbSetting GetFormSettings(
            DateTime maxSupportDate,
            List<FormDataAboutMessageEfrsbSetting.AdditionDataInfo> additionDataInfos)
        {
            return new FormDataAboutMessageEfrsbSetting(maxSupportDate)
            {
                AdditionDataInfos = additionDataInfos,
                AdditionalFormHeight = ADDITIONAL_FORM_HEIGHT_FOR_CREDITOR_CLAIM,
                InstructionNumber = InstructionUrlIds.PKIN029
            };
        }

        /// <summary>
        /// Produces two label/value pairs for the form: the creditor's name and the claim amount
        /// with its obligation text. It needs at least one registry row and one claim row;
        /// otherwise it returns null rather than an empty list.
        /// </summary>
        private static List<FormDataAboutMessageEfrsbSetting.AdditionDataInfo> GetAdditionDataInfosForCreditorClaim(CreditorRegistryDS registryDS)
        {
            if (registryDS == null ||
                !registryDS.CreditorRegistry.Any() ||
                !registryDS.CreditorClaim.Any())
            {
                return null;
            }
            return new List<FormDataAboutMessageEfrsbSetting.AdditionDataInfo>()
            {
                new FormDataAboutMessageEfrsbSetting.AdditionDataInfo()
                {
                    DisplayName = "Кредитор:",
                    DisplayValue = GetCreditorName(registryDS)
                },
                new FormDataAboutMessageEfrsbSetting.AdditionDataInfo()
                {
                    DisplayName = "Размер и вид обязательства:",
                    DisplayValue = GetAmountAndTypeOfObligationText(registryDS)
                }
            };
        }

        /// <summary>
        /// Uses only the first claim row. A database-null commitment becomes null, so the formatted
        /// text then shows just the amount.
        /// </summary>
        private static string GetAmountAndTypeOfObligationText(CreditorRegistryDS registryDS)
        {
            if (registryDS == null || !registryDS.CreditorClaim.Any())
            {
                return null;
            }
            CreditorRegistryDS.CreditorClaimRow creditorClaimRow = registryDS.CreditorClaim.FirstOrDefault();

            string commitment = creditorClaimRow.IscommitmentNull() ? null : creditorClaimRow.commitment;

            return GetAmountAndTypeOfObligationText(creditorClaimRow.claim_sum, commitment);
        }

        /// <summary>
        /// Formats the sum with digit grouping and two decimals, followed by the rouble suffix,
        /// then appends ", commitment" when one is given. For example, 1234567.5 and "loan" give "1
        /// 234 567.50 руб., loan", with separators from the current culture. Because the format
        /// uses # placeholders, a sum below one has no leading zero: 0.5 gives ".50 руб.".
        /// </summary>
        public static string GetAmountAndTypeOfObligationText(decimal claimSum, string commitment)
        {
            string result = string.Format("{0:#,#.00} руб.", claimSum);
            if (!string.IsNullOrEmpty(commitment))
            {
                result += ", " + commitment;
            }
            return result;
        }

        /// <summary>
        /// Places the GUID in its 32-digit form without hyphens (format N), which is the form the
        /// older site's link takes.
        /// </summary>
        public static string GetOldBankrotUrl(Guid messageGuid)
        {
            return string.Format("https://old.bankrot.fedresurs.ru/MessageWindow.aspx?ID={0:N}", messageGuid);
        }

        /// <summary>
        /// Places the GUID in its hyphenated form (format D), unlike the older link, which uses
        /// format N.
        /// </summary>
        public static string GetBankrotUrl(Guid messageGuid)
        {
            return string.Format("https://fedresurs.ru/bankruptmessages/{0:D}", messageGuid);
        }

        /// <summary>
        /// Passes the URL string straight to Process.Start. No check of the URL is done here.
        /// </summary>
        public static void OpenUrlInBrowser(string url)
        {
            Process.Start(url);
        }

        /// <summary>
        /// A null demand row means no message has been recorded yet, so a fresh model is derived
        /// from the procedure. Otherwise the stored row is read back.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetDataFromRowOrNew(EfrsbDemandDS.EfrsbDemandRow row, ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            if (row == null)
            {
                return GetNewDataEfrsb(manProcRow);
            }

            return GetDataEfrsbByRowWithManProcRow(row, manProcRow);
        }

        /// <summary>
        /// Meeting variant. isResult selects whether the model describes the meeting notice or the
        /// message about its results.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetDataFromRowOrNew(EfrsbDemandDS.EfrsbDemandRow row, AssemblyDS.AssemblyRow assemblyRow, bool isResult)
        {
            if (row == null)
            {
                return GetNewDataEfrsb(assemblyRow, isResult);
            }

            return GetDataEfrsbByRowWithAssemblyRow(row, assemblyRow, isResult);
        }

        /// <summary>
        /// Creditor-claim variant. The flag chooses the message type only when a new model is
        /// built. For a stored row, the type comes from the row itself.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetDataFromRowOrNew(EfrsbDemandDS.EfrsbDemandRow row, CreditorRegistryDS registryDS, bool isCreditorsDemandRegistered)
        {
            if (row == null)
            {
                return GetNewDataEfrsb(registryDS, isCreditorsDemandRegistered);
            }

            return GetDataEfrsbByRowWithRegistry(row, registryDS);
        }     

        /// <summary>
        /// Builds a fresh arbitral-decree model for a procedure. The decree type is derived from
        /// the procedure type. The search window starts at the resolution date, or at the procedure
        /// start when the resolution date is null, and ends 30 days later.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetNewDataEfrsb(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();

            // DBCommon.GetProcedureType turns the procedure id into a procedure type, and
            // GetArbitralDecreeByProcedure maps that type to the decree it implies.
            ArbitralDecreeType arbitralDecreeType = GetArbitralDecreeByProcedure(DBCommon.GetProcedureType(manProcRow.procedure_id, null));
            
            data.DebtorId = manProcRow.deptor_id;
            data.ManProcId = manProcRow.manproc_id;
            data.ProcedureName = GetProcedureName(manProcRow);
            data.MessageType = MessageType.ArbitralDecree;
            data.ArbitralDecreeType = arbitralDecreeType;
            // Only the message type is passed, so the decree argument defaults to None and
            // GetEventName gives the procedure-introduction event name, whatever decree was
            // derived above.
            data.EventName = GetEventName(data.MessageType);
            data.NeedOccurrenceDate = manProcRow.Isproc_start_resoluteNull() ? manProcRow.procedure_start : manProcRow.proc_start_resolute;
            data.EstimatedDate = GetEstimatedDateForManagerProcedure(data.NeedOccurrenceDate.Value);
            data.EventToolTipText = GetEventToolTipText(data.NeedOccurrenceDate.Value, data.EstimatedDate.Value);
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);

            // The procedure's own published number and date prefill the model only when they are
            // present and non-empty or non-default.
            if (!manProcRow.Isfedresurs_numberNull() && !string.IsNullOrEmpty(manProcRow.fedresurs_number))
            {
                data.MessageNumber = manProcRow.fedresurs_number;
            }

            if (!manProcRow.Isfedresurs_dateNull() && manProcRow.fedresurs_date != default(DateTime))
            {
                data.MessageDate = manProcRow.fedresurs_date;
            }

            return data;
        }

        /// <summary>
        /// Builds a fresh model from explicit message and decree types and a start date. Unlike the
        /// single-argument overload, it passes the decree to GetEventName, so decrees 8, 21 and 25
        /// get their own event names.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetNewDataEfrsb(
            ManagerProcedureDS.ManagerProcedureRow manProcRow, 
            ArbitralDecreeType arbitralDecree,
            MessageType messageType,
            DateTime needOccurrenceDate)
        {
            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();

            data.DebtorId = manProcRow.deptor_id;
            data.ManProcId = manProcRow.manproc_id;
            data.ProcedureName = GetProcedureName(manProcRow);
            data.MessageType = messageType;
            data.ArbitralDecreeType = arbitralDecree;
            data.EventName = GetEventName(data.MessageType, data.ArbitralDecreeType);
            data.NeedOccurrenceDate = needOccurrenceDate;
            data.EstimatedDate = GetEstimatedDateForManagerProcedure(data.NeedOccurrenceDate.Value);
            data.EventToolTipText = GetEventToolTipText(data.NeedOccurrenceDate.Value, data.EstimatedDate.Value);
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);

            return data;
        }

        /// <summary>
        /// Adds calendar days, not working days, unlike GetEstimatedDate.
        /// </summary>
        public static DateTime GetEstimatedDateForManagerProcedure(DateTime needOccurrenceDate)
        {
            return needOccurrenceDate.AddDays(PROCEDURE_START_DATE_PERIOD);
        }

        /// <summary>
        /// Builds a fresh model for a meeting or its results. The procedure is looked up by the
        /// meeting row's manproc_id. The published number and date are read from the meeting JSON
        /// for the selected phase.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetNewDataEfrsb(AssemblyDS.AssemblyRow assemblyRow, bool isResult)
        {
            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();

            ManagerProcedureDS.ManagerProcedureRow manProcRow =
                ManagerProcedureBO.GetByManProcId(assemblyRow.manproc_id)
                    .ManagerProcedure.FirstOrDefault();

            Meeting meetingRow = JsonConvert.DeserializeObject<Meeting>(assemblyRow.json);

            AssemblyType assemblyType;
            // The stored short value is turned into text and parsed back as the enum. If parsing
            // fails, assemblyType keeps its default, and GetMessageType then falls to its default
            // case.
            Enum.TryParse(assemblyRow.type.ToString(), out assemblyType);

            data.DebtorId = manProcRow.deptor_id;
            data.ManProcId = manProcRow.manproc_id;
            data.ProcedureName = GetProcedureName(manProcRow);
            data.MessageType = GetMessageType(assemblyType, isResult);
            data.ArbitralDecreeType = ArbitralDecreeType.None;
            data.EventName = GetEventName(data.MessageType);
            // Sets both window dates from the meeting date. The tooltip on the next line reads
            // both with .Value, so this call must come first.
            SetDatesByAssembly(data, assemblyRow, data.MessageType);
            data.EventToolTipText = GetEventToolTipText(data.NeedOccurrenceDate.Value, data.EstimatedDate.Value);
            // The meeting date is kept separately so the event name can show it.
            data.DateInEventName = assemblyRow.assembly_date;
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);
            data.MessageNumber = isResult ? meetingRow.ResultsNumberMessageEFRSB : meetingRow.NumberMessageEFRSB;
            data.MessageDate = isResult ? meetingRow.ResultsPublicationDateEFRSB : meetingRow.PublicationDateEFRSB;
            return data;
        }

        /// <summary>
        /// Builds a fresh creditor-claim model from the first registry row and the first claim row.
        /// The procedure is found through the registry row's manproc_id.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetNewDataEfrsb(CreditorRegistryDS registryDS, bool isCreditorsDemandRegistered)
        {
            CreditorRegistryDS.CreditorRegistryRow creditorRegistryRow = registryDS.CreditorRegistry.FirstOrDefault();
            CreditorRegistryDS.CreditorClaimRow creditorClaimRow = registryDS.CreditorClaim.FirstOrDefault();

            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();

            ManagerProcedureDS.ManagerProcedureRow manProcRow =
                ManagerProcedureBO.GetByManProcId(creditorRegistryRow.manproc_id)
                    .ManagerProcedure.FirstOrDefault();

            data.DebtorId = manProcRow.deptor_id;
            data.ManProcId = manProcRow.manproc_id;
            data.ProcedureName = GetProcedureName(manProcRow);
            // A registered claim gets the inclusion message type. Otherwise the model is for the
            // notice that the creditor's claim was received.
            data.MessageType = isCreditorsDemandRegistered ? MessageType.CreditorsDemandRegistered : MessageType.ReceivingCreditorDemand2;
            data.ArbitralDecreeType = ArbitralDecreeType.None;
            data.EventName = GetEventName(data.MessageType);
            // May leave both dates null when the claim row or its relevant date is missing. The
            // tooltip method below then falls back to its generic text.
            SetDatesByCreditorClaim(data, creditorClaimRow, isCreditorsDemandRegistered);
            data.EventToolTipText = GetCreditorClaimEventToolTipText(data.NeedOccurrenceDate, data.EstimatedDate, GetCreditorName(registryDS));
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);
            return data;
        }

        /// <summary>
        /// Reads a stored demand row back into a model for a procedure message. Ids, types and
        /// window dates come from the row. The procedure row supplies the name and, for most decree
        /// types, fills a missing number or date.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetDataEfrsbByRowWithManProcRow(EfrsbDemandDS.EfrsbDemandRow row, ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();
            MessageType messageType;
            ArbitralDecreeType arbitralDecreeType;

            // The stored shorts are parsed back as enums through their text. A numeric string that
            // matches no named member still parses. A failed parse leaves the default value.
            Enum.TryParse(row.message_type.ToString(), out messageType);
            Enum.TryParse(row.message_arbitral_decree_type.ToString(), out arbitralDecreeType);

            data.DebtorId = row.debtor_id;
            data.ManProcId = row.manager_procedure_id;
            data.ProcedureName = GetProcedureName(manProcRow);
            data.MessageType = messageType;
            data.ArbitralDecreeType = arbitralDecreeType;
            data.EventName = GetEventName(data.MessageType, data.ArbitralDecreeType);
            data.NeedOccurrenceDate = row.date_need_occurrence;
            data.EstimatedDate = row.date_estimated;
            data.EventToolTipText = GetEventToolTipText(data.NeedOccurrenceDate.Value, data.EstimatedDate.Value);
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);

            switch (data.ArbitralDecreeType)
            {
                // Completion and termination decrees (8, 21, 25) use only the row's own number and
                // date and never fall back to the procedure's published values. A null number
                // becomes an empty string.
                case ArbitralDecreeType.ArbitralDecree8:
                case ArbitralDecreeType.ArbitralDecree21:
                case ArbitralDecreeType.ArbitralDecree25:
                    data.MessageNumber = row.Ismessage_numberNull() ? string.Empty : row.message_number;
                    if (!row.Ismessage_dateNull() &&
                        row.message_date != default(DateTime))
                    {
                        data.MessageDate = row.message_date;
                    }
                    break;
                default:
                    // Row values take priority. The procedure's number and date fill in only when
                    // the row has none, so a row with no number but a procedure number of "123"
                    // yields "123".
                    if (!row.Ismessage_numberNull() && !string.IsNullOrEmpty(row.message_number))
                    {
                        data.MessageNumber = row.message_number;
                    }
                    if (string.IsNullOrEmpty(data.MessageNumber) &&
                        !manProcRow.Isfedresurs_numberNull())
                    {
                        data.MessageNumber = manProcRow.fedresurs_number;
                    }
                    if (!row.Ismessage_dateNull() &&
                        row.message_date != default(DateTime))
                    {
                        data.MessageDate = row.message_date;
                    }
                    if (!data.MessageDate.HasValue &&
                        !manProcRow.Isfedresurs_dateNull())
                    {
                        data.MessageDate = manProcRow.fedresurs_date;
                    }
                    break;

            }
            

            if (!row.Ismessage_efrsb_identityNull())
            {
                // Guid.ToString gives the hyphenated form, so removing the hyphens leaves 32 hex
                // digits. Guid.TryParse in SetDataInRowFromDataEfrsbModel accepts that form again.
                data.MessageGuidText = row.message_efrsb_identity.ToString().Replace("-", "");
            }
            
            return data;
        }

        /// <summary>
        /// Reads a stored demand row back for a meeting message. Ids, types and window dates come
        /// from the row. The number and date are then reconciled with the meeting JSON for the
        /// selected phase.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetDataEfrsbByRowWithAssemblyRow(
            EfrsbDemandDS.EfrsbDemandRow row,
            AssemblyDS.AssemblyRow assemblyRow,
            bool isResult)
        {
            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();

            ManagerProcedureDS.ManagerProcedureRow manProcRow =
                ManagerProcedureBO.GetByManProcId(assemblyRow.manproc_id)
                    .ManagerProcedure.FirstOrDefault();

            // The meeting JSON is parsed on each call. Its number and date fields override those
            // read from the row further down.
            Meeting meetingRow = JsonConvert.DeserializeObject<Meeting>(assemblyRow.json);

            MessageType messageType;
            ArbitralDecreeType arbitralDecreeType;
            Enum.TryParse(row.message_type.ToString(), out messageType);
            Enum.TryParse(row.message_arbitral_decree_type.ToString(), out arbitralDecreeType);

            data.DebtorId = row.debtor_id;
            data.ManProcId = row.manager_procedure_id;
            // item_id is optional in the row and is copied only when it is not null.
            if (!row.Isitem_idNull())
            {
                data.ItemId = row.item_id;
            }
            data.ProcedureName = GetProcedureName(manProcRow);
            data.MessageType = messageType;
            data.ArbitralDecreeType = arbitralDecreeType;
            data.EventName = GetEventName(data.MessageType);
            data.NeedOccurrenceDate = row.date_need_occurrence;
            data.EstimatedDate = row.date_estimated;
            data.EventToolTipText = GetEventToolTipText(data.NeedOccurrenceDate.Value, data.EstimatedDate.Value);
            data.DateInEventName = assemblyRow.assembly_date;
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);

            if (!row.Ismessage_numberNull() && !string.IsNullOrEmpty(row.message_number))
            {
                data.MessageNumber = row.message_number;
            }

            if (!row.Ismessage_dateNull() &&
                row.message_date != default(DateTime))
            {
                data.MessageDate = row.message_date;
            }

            // Each branch replaces the value when it is empty or differs from the meeting's, so
            // the model ends up holding the meeting JSON's number and date for the phase,
            // including when those are null.
            if (isResult)
            {
                if (string.IsNullOrEmpty(data.MessageNumber) ||
                    data.MessageNumber != meetingRow.ResultsNumberMessageEFRSB)
                {
                    data.MessageNumber = meetingRow.ResultsNumberMessageEFRSB;
                }
                if (!data.MessageDate.HasValue ||
                    data.MessageDate != meetingRow.ResultsPublicationDateEFRSB)
                {
                    data.MessageDate = meetingRow.ResultsPublicationDateEFRSB;
                }
            }
            else
            {
                if (string.IsNullOrEmpty(data.MessageNumber) ||
                    data.MessageNumber != meetingRow.NumberMessageEFRSB)
                {
                    data.MessageNumber = meetingRow.NumberMessageEFRSB;
                }
                if (!data.MessageDate.HasValue ||
                    data.MessageDate != meetingRow.PublicationDateEFRSB)
                {
                    data.MessageDate = meetingRow.PublicationDateEFRSB;
                }
            }

            if (!row.Ismessage_efrsb_identityNull())
            {
                data.MessageGuidText = row.message_efrsb_identity.ToString().Replace("-", "");
            }

            return data;
        }

        /// <summary>
        /// Reads a stored demand row back for a creditor claim. Unlike the other loaders, the
        /// window dates are recomputed from the first claim row rather than read from the row's
        /// stored dates.
        /// </summary>
        public static DataAboutMessageEfrsbModel GetDataEfrsbByRowWithRegistry(EfrsbDemandDS.EfrsbDemandRow row, CreditorRegistryDS registryDS)
        {
            DataAboutMessageEfrsbModel data = new DataAboutMessageEfrsbModel();

            MessageType messageType;
            Enum.TryParse(row.message_type.ToString(), out messageType);
            ArbitralDecreeType arbitralDecreeType;
            Enum.TryParse(row.message_arbitral_decree_type.ToString(), out arbitralDecreeType);

            data.DebtorId = row.debtor_id;
            data.ManProcId = row.manager_procedure_id;
            if (!row.Isitem_idNull())
            {
                data.ItemId = row.item_id;
            }

            // The procedure is looked up by the row's manager_procedure_id, not through the
            // registry.
            ManagerProcedureDS.ManagerProcedureRow manProcRow =ManagerProcedureBO.GetByManProcId(row.manager_procedure_id).ManagerProcedure.FirstOrDefault();
            data.ProcedureName = GetProcedureName(manProcRow);
            data.MessageType = messageType;
            data.ArbitralDecreeType = arbitralDecreeType;
            data.EventName = GetEventName(data.MessageType);
            // Which claim date opens the window is decided by the stored message type: the
            // inclusion type uses date_in, and any other type uses receipt_date.
            SetDatesByCreditorClaim(data, registryDS.CreditorClaim.FirstOrDefault(), messageType == MessageType.CreditorsDemandRegistered);
            data.EventToolTipText = GetCreditorClaimEventToolTipText(data.NeedOccurrenceDate, data.EstimatedDate, GetCreditorName(registryDS));
            data.MessageTypeName = GetMessageTypeName(data.MessageType, data.ArbitralDecreeType);

            if (!row.Ismessage_numberNull() && !string.IsNullOrEmpty(row.message_number))
            {
                data.MessageNumber = row.message_number;
            }

            if (!row.Ismessage_dateNull() &&
                row.message_date != default(DateTime))
            {
                data.MessageDate = row.message_date;
            }

            if (!row.Ismessage_efrsb_identityNull())
            {
                data.MessageGuidText = row.message_efrsb_identity.ToString().Replace("-", "");
            }

            return data;
        }

        /// <summary>
        /// Writes the edited model back into a demand row; it is the inverse of the loaders above.
        /// Each optional field whose model value is missing, empty or default (an empty Guid, a
        /// default DateTime) is stored as a database null rather than as that value.
        /// </summary>
        public static void SetDataInRowFromDataEfrsbModel(EfrsbDemandDS.EfrsbDemandRow row, DataAboutMessageEfrsbModel data)
        {
            row.manager_procedure_id = data.ManProcId;
            row.debtor_id = data.DebtorId;
            if (data.ItemId.HasValue &&
                data.ItemId.Value != default(Guid))
            {
                row.item_id = data.ItemId.Value;
            }
            else
            {
                row.Setitem_idNull();
            }
            // Enums are stored as shorts. The loaders read them back by parsing their numeric
            // text.
            row.message_type = (short)data.MessageType;
            row.message_arbitral_decree_type = (short)data.ArbitralDecreeType;
            if (string.IsNullOrEmpty(data.MessageNumber))
            {
                row.Setmessage_numberNull();
            }
            else
            {
                row.message_number = data.MessageNumber;
            }
            if (data.MessageDate.HasValue &&
                data.MessageDate.Value != default(DateTime))
            {
                row.message_date = data.MessageDate.Value;
            }
            else
            {
                row.Setmessage_dateNull();
            }
            // Text that does not parse as a Guid is stored as null. Both the hyphenated form and
            // the 32-digit form without hyphens parse.
            if(!string.IsNullOrEmpty(data.MessageGuidText) && Guid.TryParse(data.MessageGuidText, out Guid messageGuid))
            {
                row.message_efrsb_identity = messageGuid;
            }
            else
            {
                row.Setmessage_efrsb_identityNull();
            }

            if (data.NeedOccurrenceDate.HasValue && 
                data.NeedOccurrenceDate.Value != default(DateTime))
            {
                row.date_need_occurrence = data.NeedOccurrenceDate.Value;
            }
            else
            {
                row.Setdate_need_occurrenceNull();
            }

            if (data.EstimatedDate.HasValue && 
                data.EstimatedDate.Value != default(DateTime))
            {
                row.date_estimated = data.EstimatedDate.Value;
            }
            else
            {
                row.Setdate_estimatedNull();
            }

            // The item type is always derived from the message type, never read from the model.
            row.item_type = (short)GetItemType(data.MessageType);
        }

        /// <summary>
        /// Maps a meeting kind and phase to the register message type. A builder's creditors'
        /// meeting shares the creditors' meeting types.
        /// </summary>
        public static MessageType GetMessageType(AssemblyType assemblyType, bool isResult)
        {
            // Any meeting kind not listed maps to None whatever the phase.
            switch (assemblyType)
            {
                case AssemblyType.Creditors:
                    return isResult ? MessageType.MeetingResult : MessageType.Meeting;
                case AssemblyType.BuilderCreditors:
                    return isResult ? MessageType.MeetingResult : MessageType.Meeting;
                case AssemblyType.Committee:
                    return isResult ? MessageType.CommitteeResult : MessageType.Committee;
                case AssemblyType.Workers:
                    return isResult ? MessageType.MeetingWorkerResult : MessageType.MeetingWorker;
                case AssemblyType.Builders:
                    return isResult ? MessageType.MeetingPartBuildResult : MessageType.MeetingParticipantsBuilding;
                default:
                    return MessageType.None;
            }
        }

        /// <summary>
        /// Unmapped message types, including NONE, give ItemType.None.
        /// </summary>
        public static ItemType GetItemType(MessageType messageType)
        {
            // Notice and result types of the same meeting kind share one item type. Both
            // creditor-claim message types map to CreditorClaim.
            switch (messageType)
            {
                case MessageType.ArbitralDecree:
                    return ItemType.ProcedureProperty;
                case MessageType.MeetingResult:
                case MessageType.Meeting:
                    return ItemType.CreditorsMeeting;
                case MessageType.CommitteeResult:
                case MessageType.Committee:
                    return ItemType.CreditorsCommittee;
                case MessageType.MeetingWorkerResult:
                case MessageType.MeetingWorker:
                    return ItemType.WorkersMeeting;
                case MessageType.MeetingPartBuildResult:
                case MessageType.MeetingParticipantsBuilding:
                    return ItemType.BuildingsMeeting;
                case MessageType.ReceivingCreditorDemand2:
                case MessageType.CreditorsDemandRegistered:
                    return ItemType.CreditorClaim;
            }
            return ItemType.None;
        }

        /// <summary>
        /// Produces "debtor name, procedure short name". When no debtor row is found, the name part
        /// is empty, and the result begins with ", ".
        /// </summary>
        public static string GetProcedureName(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            string fullName = string.Empty;
            DeptorDS.DeptorRow deptorRow = DeptorBO.GetById(manProcRow.deptor_id).Deptor.FirstOrDefault();
            if (deptorRow != null)
            {
                // For procedures of a physical person, the name is shortened from its parts.
                // Otherwise the organization name is shortened.
                if (DBCommon.ProcedureForPhysical(manProcRow.procedure_id))
                {
                    string lastName = deptorRow.Islast_nameNull() ? string.Empty : deptorRow.last_name?.Trim();
                    // A last name that begins with the "ИП " prefix has the prefix removed before
                    // shortening and added back in front of the short name. This keeps the prefix
                    // from being treated as part of the surname.
                    bool isIP = lastName.StartsWith("ИП ");
                    if (isIP)
                    {
                        lastName = lastName.Substring(3);
                    }
                    string firstName = deptorRow.Isfirst_nameNull() ? string.Empty : deptorRow.first_name?.Trim();
                    string middleName = deptorRow.Ismiddle_nameNull() ? string.Empty : deptorRow.middle_name?.Trim();
                    fullName = StringUtils.ShortName(firstName, middleName, lastName);
                    if (isIP)
                    {
                        fullName = string.Format("ИП " + fullName);
                    }
                }
                else
                {
                    fullName = StringUtils.GetOrganizationShortName(deptorRow.name);
                }
            }
            return string.Format("{0}, {1}", fullName, manProcRow.p_shortname);
        }

        /// <summary>
        /// For decree messages, the decree type chooses the text. None and decree 19 share the
        /// procedure-introduction name, while decrees 11, 7, 1 and 18 fall to the default and get
        /// an empty string. Notice and result types of the same meeting kind share one name.
        /// </summary>
        public static string GetEventName(MessageType messageType, ArbitralDecreeType arbitralDecree = ArbitralDecreeType.None)
        {
            switch (messageType)
            {
                case MessageType.ArbitralDecree:

                    switch (arbitralDecree)
                    {
                        case ArbitralDecreeType.None:
                        case ArbitralDecreeType.ArbitralDecree19:
                            return "Публикация сведений о введении процедуры";
                        case ArbitralDecreeType.ArbitralDecree8:
                            return "Прекращение производства по делу";
                        case ArbitralDecreeType.ArbitralDecree21:
                        case ArbitralDecreeType.ArbitralDecree25:
                            return "Завершение процедуры";
                        default:
                            return String.Empty;
                    }
                case MessageType.MeetingResult:
                case MessageType.Meeting:
                    return "Собрание кредиторов";
                case MessageType.CommitteeResult:
                    return "Комитет кредиторов";
                case MessageType.Committee:
                    return "Комитет кредиторов";
                case MessageType.MeetingWorkerResult:
                    return "Собрание работников";
                case MessageType.MeetingWorker:
                    return "Собрание работников";
                case MessageType.MeetingPartBuildResult:
                    return "Собрание дольщиков";
                case MessageType.MeetingParticipantsBuilding:
                    return "Собрание дольщиков";
                case MessageType.ReceivingCreditorDemand2:
                    return "Получение требования кредитора";
                case MessageType.CreditorsDemandRegistered:
                    return "Включение требования в РТК";
            }

            return string.Empty;
        }

        /// <summary>
        /// Both dates are formatted as dd.MM.yyyy. The text says that a matching message published
        /// within this window fills in the form after data exchange.
        /// </summary>
        public static string GetEventToolTipText(DateTime startPeriod, DateTime endPeriod)
        {
            return string.Format("В сообщении соответствующего типа, опубликованном в период с {0}  по {1}, после завершения обмена данными, в окно автоматически подтянутся номер сообщения, дата публикации и ссылки на опубликованное сообщение",
                startPeriod.ToString("dd.MM.yyyy"), endPeriod.ToString("dd.MM.yyyy"));
        }

        /// <summary>
        /// With no start date, the text describes the five-working-day rule and names the creditor.
        /// Otherwise it shows the window. The end date is read with .Value here;
        /// SetDatesByCreditorClaim sets both dates together.
        /// </summary>
        public static string GetCreditorClaimEventToolTipText(DateTime? startPeriod, DateTime? endPeriod, string creditorName)
        {
            if (!startPeriod.HasValue)
            {
                return "Если сообщение было опубликовано в течение 5 рабочих дней после даты получения требования, указанной в свойствах требования," +
                    " то после завершения обмена данными в требование кредитора \"" + creditorName + "\" автоматически подтянутся " +
                    "номер сообщения, дата публикации и ссылки на опубликованное сообщение.";
            }
            return string.Format("В сообщении соответствующего типа, опубликованном в период с {0:dd.MM.yyyy}  по {1:dd.MM.yyyy}, ",
                startPeriod.Value, endPeriod.Value) + "после завершения обмена данными в окно автоматически подтянутся номер сообщения, " +
                "дата публикации и ссылки на опубликованное сообщение";
        }

        /// <summary>
        /// Resolves the creditor through the first registry row. A null registry or an empty
        /// registry gives an empty string.
        /// </summary>
        public static string GetCreditorName(CreditorRegistryDS registryDS)
        {
            return GetCreditorName(registryDS?.CreditorRegistry.FirstOrDefault());
        }

        public static string GetCreditorName(CreditorRegistryDS.CreditorRegistryRow registryRow)
        {
            if(registryRow == null)
            {
                return string.Empty;
            }

            // Loads the contact by the registry row's contact_id and takes the first match, if
            // any.
            return GetCreditorName(ContactBO.GetById(registryRow.contact_id).Contact.FirstOrDefault());
        }

        public static string GetCreditorName(ContactDS.ContactRow contactRow)
        {
            if (contactRow == null)
            {
                return string.Empty;
            }

            // The short name is preferred. ContactFullName is used only when the short name is
            // empty, and an empty string is returned when both are empty.
            if (!string.IsNullOrEmpty(contactRow?.shortname))
            {
                return contactRow.shortname;
            }
            else if (!string.IsNullOrEmpty(contactRow?.ContactFullName))
            {
                return contactRow.ContactFullName;
            }
            return string.Empty;
        }

        /// <summary>
        /// Counts the period in working days through the work calendar, unlike the calendar-day
        /// addition used for procedures.
        /// </summary>
        public static DateTime GetEstimatedDate(DateTime NeedOccurrenceDate, int period)
        {
            return new WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot).GetLastWorkDateForPeriod(NeedOccurrenceDate, period);
        }

        public static ArbitralDecreeType GetArbitralDecreeByProcedure(DBCommon.ManagerProcedureType procedureType)
        {
            // Old and new variants of each procedure type map to the same decree. Debt
            // restructuring maps to 18, while property realization and deceased debtor share 19.
            // Unlisted types give None.
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    return ArbitralDecreeType.ArbitralDecree11;
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    return ArbitralDecreeType.ArbitralDecree7;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    return ArbitralDecreeType.ArbitralDecree1;
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    return ArbitralDecreeType.ArbitralDecree18;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    return ArbitralDecreeType.ArbitralDecree19;
                default:
                    return ArbitralDecreeType.None;
            }
        }

        public static void SetDatesByAssembly(
            DataAboutMessageEfrsbModel data,
            AssemblyDS.AssemblyRow assemblyRow,
            MessageType messageType)
        {
            // Result messages open their window on the meeting date and close it five working days
            // later. Notice messages close their window the day before the meeting and open it 43
            // days before that. For a meeting on day M, that gives M - 44 through M - 1. Other
            // message types leave both dates unchanged.
            switch (messageType)
            {
                case MessageType.MeetingResult:
                case MessageType.MeetingPartBuildResult:
                case MessageType.CommitteeResult:
                case MessageType.MeetingWorkerResult:
                    data.NeedOccurrenceDate = assemblyRow.assembly_date;
                    data.EstimatedDate = GetEstimatedDate(data.NeedOccurrenceDate.Value, FIVE_WORKING_DAYS);
                    break;
                case MessageType.Meeting:
                case MessageType.MeetingWorker:
                case MessageType.Committee:
                case MessageType.MeetingParticipantsBuilding:
                    data.EstimatedDate = assemblyRow.assembly_date.AddDays(-1);
                    data.NeedOccurrenceDate = data.EstimatedDate.Value.AddDays(MEETING_DATE_PERIOD);
                    break;
            }
        }

        public static void SetDatesByCreditorClaim(
            DataAboutMessageEfrsbModel data, 
            CreditorRegistryDS.CreditorClaimRow claimRow, 
            bool isCreditorsDemandRegistered)
        {
            // A missing claim row, or a null value in the relevant claim date, returns early and
            // leaves both window dates unchanged.
            if (claimRow == null)
            {
                return;
            }

            if (isCreditorsDemandRegistered)
            {
                if (claimRow.Isdate_inNull()) return;
                data.NeedOccurrenceDate = claimRow.date_in;
            }
            else
            {
                if (claimRow.Isreceipt_dateNull()) return;
                data.NeedOccurrenceDate = claimRow.receipt_date;
            }
            data.EstimatedDate = GetEstimatedDate(data.NeedOccurrenceDate.Value, FIVE_WORKING_DAYS);
        }

        public static string GetMessageTypeName(MessageType messageType, ArbitralDecreeType arbitralDecreeType)
        {
            // For decree messages, the name comes from the decree subtype. A decree type not
            // listed breaks out of the switch and ends at the empty string, like an unknown
            // message type.
            switch (messageType)
            {
                case MessageType.ArbitralDecree:
                    {
                        switch (arbitralDecreeType)
                        {
                            case ArbitralDecreeType.ArbitralDecree11:
                                return "О введении Н";
                            case ArbitralDecreeType.ArbitralDecree1:
                                return "О введении ВУ";
                            case ArbitralDecreeType.ArbitralDecree7:
                                return "О признании должника банкротом и открытии КП";
                            case ArbitralDecreeType.ArbitralDecree18:
                                return "О признании обоснованным заявления о признании гражданина банкротом и введении РД";
                            case ArbitralDecreeType.ArbitralDecree19:
                                return "О признании гражданина банкротом и введении РИ";
                            case ArbitralDecreeType.ArbitralDecree8:
                                return "О прекращении производства по делу";
                            case ArbitralDecreeType.ArbitralDecree21:
                                return "О завершении реструктуризации долгов гражданина";
                            case ArbitralDecreeType.ArbitralDecree25:
                                return "О завершении реализации имущества гражданина";
                        }
                        break;
                    }
                case MessageType.Meeting:
                    return "Сообщение о собрании кредиторов";
                case MessageType.MeetingResult:
                    return "Сообщение о результатах проведения собрания кредиторов";
                case MessageType.Committee:
                    return "Уведомление о проведении комитета кредиторов";
                case MessageType.CommitteeResult:
                    return "Сообщение о результатах проведения комитета кредиторов";
                case MessageType.MeetingWorker:
                    return "Уведомление о проведении собрания работников";
                case MessageType.MeetingWorkerResult:
                    return "Сведения о решениях, принятых собранием работников";
                case MessageType.MeetingParticipantsBuilding:
                    return "Уведомление о проведении собрания участников строительства";
                case MessageType.MeetingPartBuildResult:
                    return "Сообщение о результатах проведения собрания участников строительства";
                case MessageType.ReceivingCreditorDemand2:
                    return "Уведомление о получении требований кредитора";
                case MessageType.CreditorsDemandRegistered:
                    return "Сообщение о включении заявленных требований в реестр требований кредиторов";
            }

            return string.Empty;
        }

        /// <summary>
        /// Joins whichever parts are present. For example, "123" with a set date gives "Сообщение
        /// №123 от dd.MM.yyyy", and a date alone gives "Сообщение от dd.MM.yyyy". When neither is
        /// present, it returns the prompt to submit or enter the message data.
        /// </summary>
        public static string GetEfrsbDataLinkText(string messageNumber, DateTime messageDate)
        {
            StringBuilder stringBuilder = new StringBuilder();

            if (!string.IsNullOrEmpty(messageNumber))
            {
                stringBuilder.AppendFormat(" №{0}", messageNumber);
            }

            if (messageDate != default(DateTime))
            {
                stringBuilder.AppendFormat(" от {0}", messageDate.ToString("dd.MM.yyyy"));
            }

            if (stringBuilder.Length > 0)
            {
                return string.Format("Сообщение{0}", stringBuilder.ToString());
            }
            return @"Кликните для подачи или ввода данных о сообщении";
        }

        /// <summary>
        /// Converts a null row, a null or empty number and a null date into the null/default values
        /// that the core overload treats as absent.
        /// </summary>
        public static string GetEfrsbDataLinkText(EfrsbDemandDS.EfrsbDemandRow row)
        {
            if (row == null)
            {
                return GetEfrsbDataLinkText(null, default(DateTime));
            }

            string messageNumber = row.Ismessage_numberNull() || string.IsNullOrEmpty(row.message_number) ? null : row.message_number;
            DateTime messageDate = row.Ismessage_dateNull()? default(DateTime) : row.message_date;

            return GetEfrsbDataLinkText(messageNumber, messageDate);
        }


        /// <summary>
        /// Same conversion, using the procedure's published number and date fields.
        /// </summary>
        public static string GetEfrsbDataLinkText(ManagerProcedureDS.ManagerProcedureRow row)
        {
            if (row == null)
            {
                return GetEfrsbDataLinkText(null, default(DateTime));
            }

            string messageNumber = row.Isfedresurs_numberNull() || string.IsNullOrEmpty(row.fedresurs_number) ? null : row.fedresurs_number;
            DateTime messageDate = row.Isfedresurs_dateNull() ? default(DateTime) : row.fedresurs_date;

            return GetEfrsbDataLinkText(messageNumber, messageDate);
        }

        /// <summary>
        /// A null row or missing JSON gives the prompt text. Otherwise the meeting JSON is parsed,
        /// and the number and date for the chosen phase are taken from it.
        /// </summary>
        public static string GetAssemblyEfrsbDataLinkText(AssemblyDS.AssemblyRow row, bool isResult)
        {
            if (row == null ||
                row.IsjsonNull() ||
                string.IsNullOrEmpty(row.json))
            {
                return GetEfrsbDataLinkText(null, default(DateTime));
            }

            Meeting meeting = JsonConvert.DeserializeObject<Meeting>(row.json);
            string messageNumber = isResult ?
                string.IsNullOrEmpty(meeting.ResultsNumberMessageEFRSB) ? null : meeting.ResultsNumberMessageEFRSB :
                string.IsNullOrEmpty(meeting.NumberMessageEFRSB) ? null : meeting.NumberMessageEFRSB;
            // A null publication date becomes the default DateTime, which the core overload leaves
            // out of the text.
            DateTime messageDate = isResult ?
                meeting.ResultsPublicationDateEFRSB.GetValueOrDefault() :
                meeting.PublicationDateEFRSB.GetValueOrDefault();

            return GetEfrsbDataLinkText(messageNumber, messageDate);
        }

        /// <summary>
        /// Builds the same number/date suffix as GetEfrsbDataLinkText, but names the claim message
        /// kind. With nothing present, it prompts to publish a message (inclusion) or a notice
        /// (receipt) of that kind.
        /// </summary>
        public static string GetCreditorClaimEfrsbDataLinkText(string messageNumber, DateTime messageDate, bool isCreditorsDemandRegistered)
        {
            StringBuilder stringBuilder = new StringBuilder();

            if (!string.IsNullOrEmpty(messageNumber))
            {
                stringBuilder.AppendFormat(" №{0}", messageNumber);
            }

            if (messageDate != default(DateTime))
            {
                stringBuilder.AppendFormat(" от {0}", messageDate.ToString("dd.MM.yyyy"));
            }

            string messageName = isCreditorsDemandRegistered ? "о включении требования":"о получении требования";

            if (stringBuilder.Length > 0)
            {
                return string.Format("Сообщение {0}{1}", messageName, stringBuilder.ToString());
            }
            return string.Format("Опубликуйте на ЕФРСБ {0} {1}", isCreditorsDemandRegistered ? "сообщение" : "уведомление", messageName);
        }
    }
}
