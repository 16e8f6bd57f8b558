/*
 * Holds small predicate classes used inside ProcedureService, a helper that merges one Guid
 * dictionary into another, and two static repositories for contracts and procedure parameters.
 * Each predicate class keeps a captured value in a public field and compares every candidate row
 * or directory against it, so that field must be set before the predicate runs. ContractRepository
 * builds display strings for contract rows by chaining small string builders over StringTable
 * fragments. It also moves contract rows to and from the database through ItemTableAdapter on the
 * shared DbConnectionManager connection. ProcedureRepository reads procedure parameters the same
 * way through ParamsTableAdapter, and most data methods rethrow any failure inside their try block
 * as DataAccessException.
 */
using log4net;
using Newtonsoft.Json;
using Npgsql;
using OBVEVO.Domain;
using OBVEVO.Domain.ActionLog;
using OBVEVO.Domain.AuthoriseNotificationsInfo;
using OBVEVO.Domain.InventoryItems;
using OBVEVO.Domain.LingvoCore;
using OBVEVO.Domain.ManagerConstructionAbandonment;
using OBVEVO.Domain.ManagerOKOF;
using OBVEVO.Domain.ManagerOKPF;
using OBVEVO.Domain.ManagerOKS;
using OBVEVO.Domain.ManagerProcedureTeam;
using OBVEVO.Domain.Mod.GOZ;
using OBVEVO.Domain.Mod.Migration;
using OBVEVO.Domain.Procedures;
using OBVEVO.Domain.Reference.Catalogs;
using OBVEVO.Domain.Reference.OKOF;
using OBVEVO.Domain.Register.Documents;
using OBVEVO.Domain.Responses;
using OBVEVO.Domain.SessionRestriction;
using OBVEVO.Domain.UiUtilities.WarningClasses;
using AmaCore;
using App.Core2;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DataSync {
    public partial class ProcedureService {
        internal sealed partial class CourtDateFilters {
            /// <summary>
            /// Presence checks and selectors over ProcedureContinueInfo.CourtDocDate. The two Value
            /// accessors throw InvalidOperationException when the date is absent, so they should
            /// only run on records that have already passed a presence check.
            /// </summary>
            internal bool HasCourtDocDate(ProcedureContinueInfo info)
                => info.CourtDocDate.HasValue;
            internal DateTime CourtDocDateValue(ProcedureContinueInfo info)
                => info.CourtDocDate.Value;
            /// <summary>
            /// Returns the negation of HasCourtDocDate and IsCourtDocDatePresent, which both give
            /// the same answer for any record.
            /// </summary>
            internal bool HasNoCourtDocDate2(ProcedureContinueInfo info)
                => !info.CourtDocDate.HasValue;
            internal bool IsCourtDocDatePresent(ProcedureContinueInfo info)
                => info.CourtDocDate.HasValue;
            internal DateTime CourtDocDateRaw(ProcedureContinueInfo info)
                => info.CourtDocDate.Value;
        }

        /// <summary>
        /// Captures a procedure Guid and selects creditor rows that carry that same ProcedureId.
        /// </summary>
        internal sealed class ProcedureIdFilter2 {
            public Guid ProcedureId;
            /// <summary>
            /// Copies the captured id from another instance. With null, ProcedureId stays
            /// Guid.Empty, so MatchesProcedureId then selects rows whose ProcedureId is Guid.Empty
            /// unless the field is assigned afterwards.
            /// </summary>
            public ProcedureIdFilter2(ProcedureIdFilter2 other) {
                if (other != null) {
                    ProcedureId = other.ProcedureId;
                }
            }
            internal bool MatchesProcedureId(CreditorRegistryDataSet.CreditorRow row)
                => row.ProcedureId == ProcedureId;
        }

        /// <summary>
        /// Holds two registry rows. A candidate matches the source side when its OwnerId2 equals
        /// Source.ReferenceId3, and matches the target side when its Identifier equals
        /// Target.ContractId.
        /// </summary>
        internal sealed class SourceTargetFilter {
            public CreditorRegistryDataSet.CreditorRegistryRow Source;
            public CreditorRegistryDataSet.CreditorRegistryRow Target;
            public Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> SourceMatch;
            public Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> TargetMatch;
            /// <summary>
            /// With a null argument both rows stay null. Each Matches method dereferences its row,
            /// so Source or Target must be assigned before the corresponding predicate is invoked.
            /// </summary>
            public SourceTargetFilter(SourceTargetFilter other) {
                if (other != null) {
                    Source = other.Source;
                    Target = other.Target;
                }
            }
            internal bool MatchesSourceCode(CreditorRegistryDataSet.CreditorRegistryRow row)
                => row.OwnerId2 == Source.ReferenceId3;
            internal bool MatchesTargetId(CreditorRegistryDataSet.CreditorRegistryRow row)
                => row.Identifier == Target.ContractId;
        }

        /// <summary>
        /// Selects CreditorRow2 rows whose RegistryId equals the SourceId of the captured Reference
        /// row. Reference must be non-null when MatchesReference runs.
        /// </summary>
        internal sealed class ReferenceFilter {
            public CreditorRegistryDataSet.CreditorRow2 Reference;
            public ReferenceFilter(ReferenceFilter other) {
                if (other != null) {
                    Reference = other.Reference;
                }
            }
            internal bool MatchesReference(CreditorRegistryDataSet.CreditorRow2 row)
                => row.RegistryId == Reference.SourceId;
        }

        /// <summary>
        /// Selects account rows whose Key equals the captured Link row's ContactId. The copy
        /// constructor leaves Link null when given null, and Link must be set before matching.
        /// </summary>
        internal sealed class LinkFilter {
            public CreditorRegistryDataSet.CreditorAccountRow Link;
            public LinkFilter(LinkFilter other) {
                if (other != null) {
                    Link = other.Link;
                }
            }
            internal bool MatchesLink(CreditorRegistryDataSet.CreditorAccountRow row)
                => row.Key == Link.ContactId;
        }

        internal sealed class ContextFilter {
            public IncomingMailDataSet.IncomingMailRow Context;
            public ContextFilter(ContextFilter other) {
                if (other != null) {
                    Context = other.Context;
                }
            }
            /// <summary>
            /// A row with a null Column06 never matches, whatever its owner. Only rows where
            /// Column06 is present have OwnerId2 compared with the mail row's OwnerId, and Context
            /// must be set for that comparison.
            /// </summary>
            internal bool IsUnlinkedForContext(CreditorRegistryDataSet.CreditorRegistryRow row)
                => !row.IsColumn06Null() && row.OwnerId2 == Context.OwnerId;
        }

        internal sealed class DirectoryNameFilter {
            public Guid DirectoryId;
            public DirectoryNameFilter() { }
            /// <summary>
            /// CompareString with textCompare false is an ordinal, case-sensitive comparison, and
            /// Guid.ToString() gives the lowercase hyphenated form. A directory named with
            /// uppercase hex digits therefore does not match. An unset DirectoryId compares against
            /// the all-zero Guid text.
            /// </summary>
            internal bool MatchesDirectoryName(DirectoryInfo directory)
                => Operators.CompareString(directory.Name, DirectoryId.ToString(), false) == 0;
        }

        internal sealed class FolderNameFilter {
            public Guid FolderId;
            public FolderNameFilter() { }
            /// <summary>
            /// Uses the same ordinal, case-sensitive name match as DirectoryNameFilter, against
            /// FolderId.
            /// </summary>
            internal bool MatchesFolderName(DirectoryInfo directory)
                => Operators.CompareString(directory.Name, FolderId.ToString(), false) == 0;
        }
    }

    /// <summary>
    /// The StandardModule attribute marks the class as a Visual Basic module, so Visual Basic
    /// callers can reach its shared members without naming the class.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    sealed class DictionaryExtensions {
        /// <summary>
        /// Добавляет в словарь (target) элементы из другого словаря (source), ключей которых в нём ещё нет.
        /// </summary>
        /// <param name="target">Словарь назначения.</param>
        /// <param name="source">Словарь источник.</param>
        public static void CopyMissingEntries(Dictionary<Guid, Guid> target, Dictionary<Guid, Guid> source) {
            // The struct enumerator starts as default so that the finally block can always call
            // Dispose. Disposing a default Dictionary enumerator does nothing.
            Dictionary<Guid, Guid>.Enumerator enumerator = default;
            // If either dictionary is null, nothing happens. Existing keys keep their values:
            // target {A→1} merged with source {A→2, B→3} becomes {A→1, B→3}.
            if (target != null && source != null) {
                try {
                    enumerator = source.GetEnumerator();
                    while (enumerator.MoveNext()) {
                        KeyValuePair<Guid, Guid> pair = enumerator.Current;
                        if (!target.ContainsKey(pair.Key)) {
                            target.Add(pair.Key, pair.Value);
                        }
                    }
                } finally {
                    enumerator.Dispose();
                }
            }
        }
    }

    /// <summary>
    /// Exposed to COM. Every member is static, and the logger is the only shared state.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ContractRepository {
        private static ILog log = LogFactory.GetLogger();

        /// <summary>
        /// Конструктор по умолчанию.
        /// </summary>
        public ContractRepository() { }

        /// <summary>
        /// Добавляет к строке подпись и значение.
        /// </summary>
        /// <param name="text">Строка, в которую добавляют новую информацию. Если строка пуста, то разделитель не добавляется</param>
        /// <param name="label">Подпись</param>
        /// <param name="value">Строка с добавляемой информацией. Если строка пуста, то ничего не добавляется</param>
        private static string AppendWithSeparator(string text, string label, string value) {
            // CompareString treats null as equal to an empty string, so a null value is skipped
            // exactly like an empty one. Example: text "A", label "L:", value "5" gives "A" +
            // Separator + "L:5". Text "" gives "L:5", and value "" returns "A" unchanged.
            if (Operators.CompareString(value, string.Empty, false) != 0) {
                if (Operators.CompareString(text, string.Empty, false) != 0) {
                    text += StringTable.Separator();
                }

                text = text + label + value;
            }

            return text;
        }

        /// <summary>
        /// Builds the leading parts from kind, number, start and end, then adds a bracketed text
        /// chosen by useOwnText. Trace with kind "K", number "7", start "S", end "", useOwnText
        /// false and other "O": "K"+Separator, then PrefixText+"7", then Separator+StartLabel+"S",
        /// then a trailing Separator, then SectionText, then OpenText+"O"+CloseText.
        /// </summary>
        public static string BuildFullAddress(string kind, string number, string startText, string endText, bool useOwnText, string ownText, string otherText) {
            string result = string.Empty;
            if (Operators.CompareString(kind, string.Empty, false) != 0) {
                result = result + kind + StringTable.Separator();
            }

            // The number follows the kind's separator directly after PrefixText, so no extra
            // separator goes between the two.
            if (Operators.CompareString(number, string.Empty, false) != 0) {
                result = result + StringTable.PrefixText() + number;
            }

            result = AppendWithSeparator(result, StringTable.StartLabel(), startText);
            result = AppendWithSeparator(result, StringTable.EndLabel(), endText);
            // A separator is added after the leading parts only when some of them produced text,
            // so an all-empty head starts straight at the section or bracket text.
            if (Operators.CompareString(result, string.Empty, false) != 0) {
                result += StringTable.Separator();
            }

            // SectionText goes in only when there is no end text but at least one of the two
            // bracket texts is non-empty.
            if (string.IsNullOrEmpty(endText)) {
                if (!string.IsNullOrEmpty(otherText) || !string.IsNullOrEmpty(ownText)) {
                    result += StringTable.SectionText();
                }
            }

            // With useOwnText set, an empty ownText adds no brackets at all. Otherwise brackets
            // are always added, even around an empty or null otherText, because concatenating null
            // gives an empty string.
            if (useOwnText) {
                if (Operators.CompareString(ownText, string.Empty, false) != 0) {
                    result = result + StringTable.OpenText() + ownText + StringTable.CloseText();
                }
            } else {
                result = result + StringTable.OpenText() + otherText + StringTable.CloseText();
            }

            // When both bracket texts are empty but an end text exists, one more CloseText is
            // appended at the end.
            if (string.IsNullOrEmpty(ownText) && string.IsNullOrEmpty(otherText) && !string.IsNullOrEmpty(endText)) {
                result += StringTable.CloseText();
            }

            return result;
        }

        /// <summary>
        /// Uses the same leading layout as BuildFullAddress. Here the bracket always holds
        /// extraText, even when it is empty, and the caller's suffix comes after CloseText.
        /// </summary>
        public static string BuildAddressWithSuffix(string kind, string number, string startText, string endText, string extraText, string suffix) {
            string result = string.Empty;
            if (Operators.CompareString(kind, string.Empty, false) != 0) {
                result = result + kind + StringTable.Separator();
            }

            if (Operators.CompareString(number, string.Empty, false) != 0) {
                result = result + StringTable.PrefixText() + number;
            }

            result = AppendWithSeparator(result, StringTable.StartLabel(), startText);
            result = AppendWithSeparator(result, StringTable.EndLabel(), endText);
            if (Operators.CompareString(result, string.Empty, false) != 0) {
                result += StringTable.Separator();
            }

            // SectionText appears only when there is no end text and extraText is non-empty.
            if (string.IsNullOrEmpty(endText) && !string.IsNullOrEmpty(extraText)) {
                result += StringTable.SectionText();
            }

            result = result + StringTable.OpenText() + extraText + StringTable.CloseText();
            result += suffix;
            return result;
        }

        /// <summary>
        /// Возвращает основную информацию по договору в виде строки 1
        /// </summary>
        /// <param name="contract">Договор</param>
        /// <returns>Информацию по договору в виде строки</returns>
        public static string BuildAddressFromRow(ManagerProcedureTeamDataSet.TeamRow contract) {
            // A stored standard text takes priority. Only when it comes back empty is the string
            // rebuilt from the separate columns. Version 0 selects the own-text column for the
            // brackets, and any other version selects the other-text column.
            string text = RecordHelper.GetRowString(contract, StringTable.StandardTextColumn(), RecordHelper.DefaultValue.Empty);
            if (Operators.CompareString(text, string.Empty, false) == 0) {
                text = ContractRepository.BuildFullAddress(

                    RecordHelper.GetRowString(contract, StringTable.KindColumn(), RecordHelper.DefaultValue.Empty),
                    RecordHelper.GetRowString(contract, StringTable.NumberColumn(), RecordHelper.DefaultValue.Empty),
                    RecordHelper.GetRowString(contract, StringTable.StartColumn(), RecordHelper.DefaultValue.Empty),

                    RecordHelper.GetRowString(contract, StringTable.EndColumn(), RecordHelper.DefaultValue.Empty),
                    contract.Version == 0L, RecordHelper.GetRowString(contract, StringTable.OwnTextColumn(), RecordHelper.DefaultValue.Empty),

                    RecordHelper.GetRowString(contract, StringTable.OtherTextColumn(), RecordHelper.DefaultValue.Empty));
            }

            return text;
        }

        /// <summary>
        /// Возвращает основную информацию по договору в виде строки 2
        /// </summary>
        /// <param name="contract">Договор</param>
        /// <returns>Информацию по договору в виде строки</returns>
        public static string BuildAddressWithAdditionalContracts(ManagerProcedureTeamDataSet.TeamRow contract) {
            // Starts from the plain contract text, which is kept unless Phone holds a JSON list of
            // additional agreements.
            string text = ContractRepository.BuildAddressFromRow(contract);
            string marker = string.Empty;
            if (!contract.IsPhoneNull() && !string.IsNullOrEmpty(contract.Phone)) {
                // Phone is parsed as a JSON array of AdditionalContractInfo, and malformed JSON
                // makes JsonConvert throw. An empty array "[]" takes the several-agreements branch
                // with an empty date.
                var agreements = JsonConvert.DeserializeObject<List<AdditionalContractInfo>>(contract.Phone);
                string lastDate = string.Empty;
                // With exactly one agreement, its DateFinish string goes into the bracket,
                // followed by the single-agreement marker.
                if (agreements.Count == 1) {
                    marker = StringTable.SingleAgreementText();
                    text = ContractRepository.BuildAddressWithSuffix(
                    RecordHelper.GetRowString(contract, StringTable.KindColumn(), RecordHelper.DefaultValue.Empty),
                    RecordHelper.GetRowString(contract, StringTable.NumberColumn(), RecordHelper.DefaultValue.Empty),
                    RecordHelper.GetRowString(contract, StringTable.StartColumn(), RecordHelper.DefaultValue.Empty),
                    RecordHelper.GetRowString(contract, StringTable.EndColumn(), RecordHelper.DefaultValue.Empty),

                    agreements[0].DateFinish, marker);
                } else {
                    marker = StringTable.SeveralAgreementsText();
                    // Keeps the latest DateFinish, parsing each with Convert.ToDateTime under the
                    // current culture. For finishes d1 < d3 < d2 listed in that order, lastDate
                    // ends as d2's original string, not a reformatted date. A non-empty value that
                    // cannot be parsed throws FormatException.
                    foreach (var agreement in agreements) {
                        if (string.IsNullOrEmpty(lastDate)) {
                            lastDate = agreement.DateFinish;
                        } else {
                            if (DateTime.Compare(Convert.ToDateTime(lastDate),
                                Convert.ToDateTime(agreement.DateFinish)) < 0) {
                                lastDate = agreement.DateFinish;
                            }
                        }
                    }

                    text =
                        ContractRepository.BuildAddressWithSuffix(RecordHelper.GetRowString(contract, StringTable.KindColumn(), RecordHelper.DefaultValue.Empty),
                        RecordHelper.GetRowString(contract, StringTable.NumberColumn(), RecordHelper.DefaultValue.Empty),
                        RecordHelper.GetRowString(contract, StringTable.StartColumn(), RecordHelper.DefaultValue.Empty),
                        RecordHelper.GetRowString(contract, StringTable.EndColumn(), RecordHelper.DefaultValue.Empty),

                        lastDate,
                        marker);
                }
            }

            return text;
        }

        /// <summary>
        /// Возвращает информацию по соглашению о расторжении договора.
        /// </summary>
        /// <param name="contract">Договор.</param>
        /// <returns>Информация по соглашению о расторжении договора.</returns>
        public static string BuildTerminationAgreementText(ManagerProcedureTeamDataSet.TeamRow contract) {
            // Contracts that are not locked get an empty string and no further fields are read.
            if (!contract.IsLocked) {
                return string.Empty;
            }

            string text = string.Empty;
            text += StringTable.TerminationText();
            // ToShortDateString follows the current culture, so the date layout changes with the
            // user's settings.
            if (!contract.IsEndDateNull()) {
                text += contract.EndDate.ToShortDateString();
            }

            if (!contract.IsEmailNull() && !string.IsNullOrEmpty(contract.Email)) {
                // Email holds a JSON TerminationAgreementInfo. Its name, then the number and date
                // when present, are appended, and CloseText ends that part.
                var agreement =
                                                JsonConvert.DeserializeObject<TerminationAgreementInfo>(contract.Email);
                text = text + StringTable.AgreementNameSeparator() + agreement.Name;
                if (!string.IsNullOrEmpty(agreement.Number)) {
                    text = text + StringTable.AgreementNumberLabel() + agreement.Number;
                }

                if (agreement.AgreementDate.HasValue) {
                    text = text + StringTable.AgreementDateLabel() + agreement.AgreementDate.Value.ToShortDateString();
                }

                text += StringTable.CloseText();
            }

            return text;
        }

        /// <summary>
        /// Возвращает информацию по сумме договора.
        /// </summary>
        /// <param name="contract">Договор.</param>
        /// <returns>Строка с суммой договора.</returns>
        public static string BuildPaymentText(ManagerProcedureTeamDataSet.TeamRow contract) {
            string text = string.Empty;
            // Sequence picks the output. Null or 0 gives an amount with a suffix chosen by
            // Quantity, 1 gives an amount with the alternative suffix, 2 gives SpecialPaymentText,
            // and 4 gives the title of PaymentMethod.None. Any other value falls through to
            // UnknownPaymentText.
            if (contract.IsSequenceNull() || (!contract.IsSequenceNull() && contract.Sequence == 0L)) {
                // A zero or negative amount in the first two cases returns an empty string, not
                // the unknown-payment text.
                if (contract.Amount > decimal.Zero) {
                    // The amount is formatted with AmountFormat under the culture named by
                    // StringTable.CultureName, so separators come from that culture rather than
                    // from the current thread's culture.
                    double amount = Convert.ToDouble(contract.Amount);
                    text = amount.ToString(StringTable.AmountFormat(),
                        CultureInfo.CreateSpecificCulture(
                                        StringTable.CultureName()));
                    // Quantity 0 and Quantity 2 each have their own suffix. Every other Quantity,
                    // including 1, uses AmountSuffixOther.
                    if (contract.Quantity == 0L) {
                        text += StringTable.AmountSuffixKind0();
                    } else {
                        if (contract.Quantity == 2L) {
                            text += StringTable.AmountSuffixKind2();
                        } else {
                            text += StringTable.AmountSuffixOther();
                        }
                    }
                }

                return text;
            } else {
                if (!contract.IsSequenceNull() && contract.Sequence == 1L) {
                    if (contract.Amount > decimal.Zero) {
                        double amount = Convert.ToDouble(contract.Amount);
                        text = amount.ToString(StringTable.AmountFormat(),
                            CultureInfo.CreateSpecificCulture(StringTable.CultureName()));
                        text += StringTable.AmountSuffixAlternative();
                    }

                    return text;
                } else {
                    if (!contract.IsSequenceNull() && contract.Sequence == 2L) {
                        return StringTable.SpecialPaymentText();
                    } else {
                        if (!contract.IsSequenceNull() && contract.Sequence == 4L) {
                            return EnumTitles.GetTitle(RecordHelper.PaymentMethod.None);
                        }
                    }
                }
            }

            return StringTable.UnknownPaymentText();
        }

        /// <summary>
        /// Возвращает информацию по сумме договора.
        /// </summary>
        /// <param name="amountText">Сумма договора.</param>
        /// <param name="methodCode">Код способа оплаты.</param>
        /// <param name="frequencyCode">Код периодичности оплаты.</param>
        /// <returns>Строка с суммой договора.</returns>
        public static string BuildPaymentAmountText(string amountText, string methodCode, string frequencyCode) {
            // String-based counterpart of BuildPaymentText. The method code is compared ordinally
            // against the codes for Fixed, Alternative, Special and None, and the frequency code
            // picks the suffix.
            string text = string.Empty;
            double amount = 0d;
            if (!string.IsNullOrEmpty(amountText)) {
                amount = Conversions.ToDouble(amountText);
            }

            // An empty or null method code is handled the same way as the Fixed code.
            if (string.IsNullOrEmpty(methodCode) || (!string.IsNullOrEmpty(methodCode) &&
                Operators.CompareString(methodCode, RecordHelper.GetPaymentMethodCode(RecordHelper.PaymentMethod.Fixed), false) == 0)) {
                text = amount.ToString(StringTable.AmountFormat(),
                    CultureInfo.CreateSpecificCulture(StringTable.CultureName()));
                // Primary and Secondary frequency codes get the same suffixes as Quantity 0 and
                // Quantity 2 in BuildPaymentText. Any other code gets AmountSuffixOther.
                if (Operators.CompareString(frequencyCode, RecordHelper.GetPaymentFrequencyCode(RecordHelper.PaymentFrequency.Primary), false) == 0) {
                    text += StringTable.AmountSuffixKind0();
                } else {
                    if (Operators.CompareString(frequencyCode, RecordHelper.GetPaymentFrequencyCode(RecordHelper.PaymentFrequency.Secondary), false) == 0) {
                        text += StringTable.AmountSuffixKind2();
                    } else {
                        text += StringTable.AmountSuffixOther();
                    }
                }

                return text;
            } else {
                if (!string.IsNullOrEmpty(methodCode) && Operators.CompareString(methodCode,
                    RecordHelper.GetPaymentMethodCode(RecordHelper.PaymentMethod.Alternative), false) == 0) {
                    text = amount.ToString(StringTable.AmountFormat(),
                        CultureInfo.CreateSpecificCulture(StringTable.CultureName()));
                    text += StringTable.AmountSuffixAlternative();
                    return text;
                } else {
                    if (!string.IsNullOrEmpty(methodCode) && Operators.CompareString(methodCode,
                        RecordHelper.GetPaymentMethodCode(RecordHelper.PaymentMethod.Special), false) == 0) {
                        return StringTable.SpecialPaymentText();
                    } else {
                        // A non-empty code that matches none of the four methods reaches
                        // UnknownPaymentText.
                        if (!string.IsNullOrEmpty(methodCode) && Operators.CompareString(methodCode,
                            RecordHelper.GetPaymentMethodCode(RecordHelper.PaymentMethod.None), false) == 0) {
                            return EnumTitles.GetTitle(RecordHelper.PaymentMethod.None);
                        }
                    }
                }
            }

            return StringTable.UnknownPaymentText();
        }

        /// <summary>
        /// Возвращает наименование договора с реквизитами.
        /// </summary>
        /// <param name="contract">Договор.</param>
        /// <param name="withComment">Добавлять ли комментарий.</param>
        /// <returns>Строка с наименованием договора.</returns>
        public static string BuildContractDisplayName(ManagerProcedureTeamDataSet.TeamRow contract, bool withComment = true) {
            string text = string.Empty;
            // Active contracts show only the name. Inactive ones add Title and Description, and
            // only when both are present, each after a separator.
            if (contract.IsActive) {
                text = contract.Name;
            } else {
                text = contract.Name;
                if (!contract.IsTitleNull() && !contract.IsDescriptionNull()) {
                    text = text + StringTable.Separator() + contract.Title + StringTable.Separator() + contract.Description;
                }
            }

            // The comment goes between CommentOpenText and CloseText. Passing withComment false
            // drops it even when it is set.
            if (withComment && !contract.IsCommentNull()) {
                text = text + StringTable.CommentOpenText() + contract.Comment + StringTable.CloseText();
            }

            return text;
        }

        /// <summary>
        /// Возвращает краткое наименование.
        /// </summary>
        /// <param name="contract">Договор.</param>
        /// <returns>Строка с кратким наименованием.</returns>
        public static string BuildShortName(ManagerProcedureTeamDataSet.TeamRow contract) {
            string text = string.Empty;
            // The short name is Reference, followed by a separator and the region when the region
            // is non-empty.
            text = contract.Reference;
            if (!contract.IsRegionNull() && !string.IsNullOrEmpty(contract.Region)) {
                text = text + StringTable.Separator() + contract.Region;
            }

            return text;
        }

        /// <summary>
        /// Создает новую строку договора.
        /// </summary>
        /// <param name="dataSet">Набор данных договоров.</param>
        /// <returns>Новая строка договора.</returns>
        public static ManagerProcedureTeamDataSet.TeamRow CreateNewContractRow(ManagerProcedureTeamDataSet dataSet) {
            // The new row gets a fresh Guid but is not added to TeamTable. The caller must add it
            // before InsertContract can find it among the Added changes.
            ManagerProcedureTeamDataSet.TeamRow row = dataSet.TeamTable.NewTeamRow();
            row.Id = Guid.NewGuid();

            return row;
        }

        /// <summary>
        /// Добавляет в бд договор.
        /// </summary>
        /// <param name="dataSet">Договор.</param>
        /// <param name="transaction">Транзакция базы данных.</param>
        /// <returns>Идентификатор договора.</returns>
        public static Guid InsertContract(ManagerProcedureTeamDataSet dataSet, IDbTransaction transaction = null) {
            // With no caller transaction, the method opens and commits its own ReadCommitted
            // transaction. When a transaction is supplied, it only enlists in it and leaves commit
            // or rollback to the caller.
            var adapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }

                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                // Only rows in the Added state are written. The Id returned comes from the first
                // row of the Added changes, so when several rows are added only one Id comes back.
                DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.TeamTable.GetChanges(DataRowState.Added));
                var added = (ManagerProcedureTeamDataSet.TeamRow)dataSet.TeamTable.GetChanges(DataRowState.Added)
                                                    .Rows[0];
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }

                return added.Id;
            } catch (Exception ex) {
                // Records the exception in the Visual Basic Err object before it is wrapped.
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                if (transaction == null) {
                    // Rolls back only a transaction this method opened itself. A caller's
                    // transaction is left for the caller to handle.
                    adapter.Transaction?.Rollback();
                }

                throw new DataAccessException(StringTable.InsertContractError(), inner);
            }
        }

        /// <summary>
        /// Возвращает договор по идентификатору договора.
        /// </summary>
        /// <param name="id">Идентификатор договора.</param>
        /// <param name="connection">Подключение к базе данных.</param>
        /// <returns>Договор.</returns>
        public static ManagerProcedureTeamDataSet LoadContractSet(Guid id, IDbConnection connection = null) {
            // Falls back to the shared connection when none is passed. The data set is filled
            // through SecondaryCommand, with the id bound to the parameter named by LocalText649.
            ItemTableAdapter adapter = null;
            try {
                if (connection == null) {
                    connection = DbConnectionManager.Connection;
                }

                adapter = new ItemTableAdapter(ref connection);
                var dataSet = new ManagerProcedureTeamDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadContractSetError(), inner);
            }
        }

        /// <summary>
        /// Возвращает договор по идентификатору договора.
        /// </summary>
        /// <param name="id">Идентификатор договора.</param>
        /// <returns>Договор.</returns>
        public static ManagerProcedureTeamDataSet LoadContractSetWithLogging(Guid id) {
            // Logs a warning naming ContractRepository on every call, before any query runs. The
            // adapter construction and the log call sit outside the try, so their failures are not
            // wrapped. Unlike LoadContractSet, this method fills through the adapter's base
            // SelectCommand with the IdParameter binding.
            ItemTableAdapter adapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
            log.WarnFormat(StringTable.LegacyCallWarning(), typeof(ContractRepository).Name);
            try {
                var dataSet = new ManagerProcedureTeamDataSet();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadContractError(), inner);
            }
        }

        /// <summary>
        /// Обновляет договор в бд.
        /// </summary>
        /// <param name="dataSet">Договор.</param>
        public static void UpdateContracts(ManagerProcedureTeamDataSet dataSet) {
            // Writes only Modified rows, inside one ReadCommitted transaction, and leaves added
            // and deleted rows pending. When there are no modified rows, the empty transaction is
            // still committed.
            ItemTableAdapter adapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
            try {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                var changes = dataSet.GetChanges(DataRowState.Modified);
                if (changes != null) {
                    adapter.DataAdapter.Update(changes);
                }
                adapter.Transaction.Commit();
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateContractsError(), inner);
            }
        }

        /// <summary>
        /// Обновляет поле договора.
        /// </summary>
        /// <param name="id">Идентификатор договора.</param>
        /// <param name="value">Новое значение.</param>
        public static void UpdateContractField(Guid id, string value) {
            // Installs the adapter's InsertCommand as UpdateCommand and binds the value, then the
            // id. It executes that command directly rather than through DataAdapter.Update, inside
            // its own ReadCommitted transaction.
            ItemTableAdapter adapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
            try {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand = adapter.InsertCommand;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.ValueParameter(), RecordHelper.ToDbValue(value));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (adapter.Transaction != null) {
                    adapter.Transaction.Commit();
                }
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                if (adapter.Transaction != null) {
                    adapter.Transaction.Rollback();
                }

                throw new DataAccessException(StringTable.UpdateContractFieldError(), inner);
            }
        }

        /// <summary>
        /// Удаляет договор.
        /// </summary>
        /// <param name="id">Идентификатор договора.</param>
        /// <returns>Признак успешного удаления договора.</returns>
        public static bool DeleteContract(Guid id) {
            // Guid.Empty is rejected without touching the database. No transaction is opened here,
            // and the result is true when at least one row was affected.
            if (id == Guid.Empty) {
                return false;
            }

            var adapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
            try {
                DbAdapterHelper.AddParameter(adapter.DeleteCommand,
                    StringTable
                    .IdParameter(),
                    id, DbType.Guid);
                return Conversions.ToInteger(RuntimeHelpers.GetObjectValue(adapter.DeleteCommand.ExecuteNonQuery())) > 0;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.DeleteContractError(), inner);
            }
        }

        /// <summary>
        /// Копирует данные договора.
        /// </summary>
        /// <param name="source">Договор, данные которого необходимо скопировать.</param>
        /// <param name="target">Договор, в который необходимо скопировать данные.</param>
        /// <returns>Договор назначения.</returns>
        public static ManagerProcedureTeamDataSet.TeamRow CopyContractRow(ManagerProcedureTeamDataSet.TeamRow source, ManagerProcedureTeamDataSet.TeamRow target) {
            // The target gets a new Id rather than the source's, so the copy is a separate
            // contract. Nullable columns are copied only when set in the source, so a null source
            // value leaves the target's existing value in place. Columns not assigned here keep
            // the target's values.
            target.Id = Guid.NewGuid();
            target.Name = source.Name;
            if (!source.IsTitleNull())
            {
                target.Title = source.Title;
            }

            if (!source.IsDescriptionNull())
            {
                target.Description = source.Description;
            }

            target.IsActive = source.IsActive;
            target.OwnerId = source.OwnerId;
            if (!source.IsCategoryNull())
            {
                target.Category = source.Category;
            }

            if (!source.IsStatusNull())
            {
                target.Status = source.Status;
            }

            if (!source.IsCommentNull())
            {
                target.Comment = source.Comment;
            }

            target.Version = source.Version;
            target.Quantity = source.Quantity;
            return target;
        }

        /// <summary>
        /// Возвращает договор.
        /// </summary>
        /// <param name="id">Идентификатор.</param>
        /// <param name="date">Дата.</param>
        /// <returns>Договор.</returns>
        public static ManagerProcedureTeamDataSet LoadContractsByDate(Guid id, DateTime date) {
            // The adapter builds the query from the id and the date. The whole body, including
            // adapter construction, sits inside the try, so any failure surfaces as
            // DataAccessException.
            try {
                var adapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
                IDbCommand command = adapter.CreateSelectByIdAndDateCommand(id, date);
                adapter.DataAdapter.SelectCommand = command;
                var dataSet = new ManagerProcedureTeamDataSet();
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadContractsByDateError(), inner);
            }
        }
    }

    /// <summary>
    /// Reads procedure parameters. Each method builds a new ParamsTableAdapter on the shared
    /// connection and fills a fresh data set or returns a count.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ProcedureRepository {
        private static ILog log = LogFactory.GetLogger();

        /// <summary>
        /// Fills through SecondaryCommand with no parameters bound.
        /// </summary>
        public static ProcedureParamsDataSet LoadAll() {
            try {
                var adapter = new ParamsTableAdapter(ref DbConnectionManager.Connection);
                var dataSet = new ProcedureParamsDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadParamsError(), inner);
            }
        }

        /// <summary>
        /// The warning is logged on every call, outside the try, before the adapter's base
        /// SelectCommand runs with the procedure id bound.
        /// </summary>
        public static ProcedureParamsDataSet LoadById(Guid id) {
            log.WarnFormat(StringTable.LegacyCallWarning(), typeof(ProcedureRepository).Name);
            try {
                var adapter = new ParamsTableAdapter(ref DbConnectionManager.Connection);
                var dataSet = new ProcedureParamsDataSet();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcedureIdParameter(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadParamsByIdError(), inner);
            }
        }

        /// <summary>
        /// Delegates filtering by id and key to the adapter's FillByDocumentId. Failures are
        /// wrapped with the same message LoadAll uses.
        /// </summary>
        public static ProcedureParamsDataSet LoadByIdAndKey(Guid id, string key) {
            try {
                return new ParamsTableAdapter(ref DbConnectionManager.Connection).FillByDocumentId(id,
                    key);
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadParamsError(),
                    inner);
            }
        }

        /// <summary>
        /// Runs the adapter's insertCommand as a scalar query bound to the procedure id. A DBNull
        /// result returns 0, and a null result also ends as 0 through Conversions.ToInteger.
        /// </summary>
        public static int CountById(Guid id) {
            try {
                var adapter = new ParamsTableAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.insertCommand, StringTable.ProcedureIdParameter(), RecordHelper.ToDbValue(id));
                object count = RuntimeHelpers.GetObjectValue(adapter.insertCommand.ExecuteScalar());
                if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(count))) {
                    return 0;
                }

                return Conversions.ToInteger(count);
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadParamsByIdError(), inner);
            }
        }

        /// <summary>
        /// Fills through the adapter's updateCommand, with the id bound under the
        /// DocumentIdParameter name.
        /// </summary>
        public static ProcedureParamsDataSet LoadActiveById(Guid id) {
            try {
                var adapter = new ParamsTableAdapter(ref DbConnectionManager.Connection);
                var dataSet = new ProcedureParamsDataSet();
                adapter.DataAdapter.SelectCommand = adapter.updateCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DocumentIdParameter(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception inner = ex;
                throw new DataAccessException(StringTable.LoadParamsByIdError(), inner);
            }
        }
    }
}
