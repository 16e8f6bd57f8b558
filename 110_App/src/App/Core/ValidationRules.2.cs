/*
 * Runs a fixed series of completeness checks over a procedure report and returns the problems it
 * finds as ProcedureDetails, each carrying its message in the procedure name. BuildAllIssues calls
 * the section collectors and the single checks in a set order. Collectors return a list or null,
 * single checks return one issue or null, and the ValidationExtensions helpers drop every null, so
 * null always means there is nothing to report. Some checks run only for certain procedure kinds
 * or configuration flags. Per-item checks build one message per item by joining fragments with
 * AppendSegment.
 */
using AmaCore;
using App.Browser;
using App.Forms2;
using App.Resources;
using BankCards;
using Reports2;
using OBVEVO.Domain.Manager;
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.Core
{
    /// <summary>
    /// Every member is static and works only on the report and settings passed in, so a rule can be
    /// called on its own as well as through BuildAllIssues.
    /// </summary>
    public class ValidationRules
    {
        /// <summary>
        /// The returned list never holds null, and its order follows the order of the calls below.
        /// With a null report the collectors add nothing, but CheckFirstLevelFlag still returns its
        /// issue, so the list then holds exactly one entry.
        /// </summary>
        public static List<ProcedureDetails> BuildAllIssues(ProcedureReport report, ReportSettings settings)
        {
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            /// 0.0 Основные сведения
            ValidationExtensions.AddAllIfPresent(issues, CollectCoreIssues(report));
            /// 0.1 Общая характеристика
            ValidationExtensions.AddAllIfPresent(issues, CollectDerivedIssues(report));
            /// 0.4 Рыночная деятельность
            ValidationExtensions.AddAllIfPresent(issues, CollectConditionalIssues(report));
            /// 1 Должник
            ValidationExtensions.AddAllIfPresent(issues, CollectEntryIssues(report));
            /// 2. Сделки
            ValidationExtensions.AddAllIfPresent(issues, CollectRecordIssues(report));
            /// 3 Контролирующие лица
            ValidationExtensions.AddAllIfPresent(issues, CollectSectionIssues(report, settings));
            /// 4 Конкурсная масса
            ValidationExtensions.AddIfPresent(issues, CheckFirstLevelFlag(report));
            /// 5 Учредитель, Среднесписочная численность
            ValidationExtensions.AddIfPresent(issues, CheckStatusFlags(report));
            // The plan entries and the first purchase code are checked only when the lower-cased
            // procedure number equals the kind-one or kind-two code.
            if (report.IsKindOneOrTwo())
            {
                /// 6 Проект реорганизации
                ValidationExtensions.AddIfPresent(issues, CheckAddressAssignments(report));
                /// 7 Заемные средства
                ValidationExtensions.AddIfPresent(issues, CheckMissingCodes(report));
            }
            // The deadline and plan-measure checks run only for kind-three reports. This is a
            // separate if, so it is tested whether or not the previous branch ran.
            if (report.IsKindThree())
            {
                /// 9 Активы
                ValidationExtensions.AddIfPresent(issues, CheckDeadlineWindow(report));
                /// 10 Конкурсная масса
                ValidationExtensions.AddIfPresent(issues, CheckPlanMeasures(report));
            }
            return issues;
        }

        /// <summary>
        /// 0.0 Основные сведения
        /// </summary>
        public static IEnumerable<ProcedureDetails> CollectCoreIssues(ProcedureReport report)
        {
            // The list is created before the guard, but a null report or a null AssetsInfo returns
            // null instead of an empty list. AddAllIfPresent treats the two cases the same way.
            List<ProcedureDetails> issues = new List<ProcedureDetails>();

            if (report == null || report.AssetsInfo == null)
            {
                return null;
            }

            // Each of the four contact checks adds at most one issue, and they run in the order
            // email, website, mobile, fax, which fixes the order of their messages.
            ValidationExtensions.AddIfPresent(issues, CheckFirstIdentifier(report.AssetsInfo));
            ValidationExtensions.AddIfPresent(issues, CheckSecondIdentifier(report.AssetsInfo));
            ValidationExtensions.AddIfPresent(issues, CheckThirdIdentifier(report.AssetsInfo));
            ValidationExtensions.AddIfPresent(issues, CheckFourthIdentifier(report.AssetsInfo));

            return issues;
        }

        /// <summary>
        /// 0.0.1
        /// </summary>
        public static ProcedureDetails CheckFirstIdentifier(Customer customer)
        {
            // Passes when the customer is absent or the email is filled. Only a present customer
            // with a null or empty email yields an issue.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Email()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            // The message is stored in the procedure name, and no other property of the issue is
            // set.
            issue.SetProcedureName(StringTable.EmailMissingText());
            return issue;
        }

        /// <summary>
        /// 0.0.2
        /// </summary>
        public static ProcedureDetails CheckSecondIdentifier(Customer customer)
        {
            // Same rule as the email check, applied to the website field.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Website()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.WebsiteMissingText());
            return issue;
        }

        /// <summary>
        /// 0.0.4
        /// </summary>
        public static ProcedureDetails CheckThirdIdentifier(Customer customer)
        {
            // Same rule again, applied to the mobile field: a present customer with no mobile
            // value gets the issue.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Mobile()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.MobileMissingText());
            return issue;
        }

        /// <summary>
        /// 0.0.5
        /// </summary>
        public static ProcedureDetails CheckFourthIdentifier(Customer customer)
        {
            // Same rule for the fax field, the last of the four contact checks.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Fax()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.FaxMissingText());
            return issue;
        }

        /// <summary>
        /// 0.1 Общая характеристика
        /// </summary>
        public static IEnumerable<ProcedureDetails> CollectDerivedIssues(ProcedureReport report)
        {
            // The guard tests AssetsInfo, yet the checks below read DebtorInfo and CreatedOn. A
            // report that has DebtorInfo but no AssetsInfo therefore skips all three checks.
            List<ProcedureDetails> issues = new List<ProcedureDetails>();

            if (report == null || report.AssetsInfo == null)
            {
                return null;
            }

            /// 0.1.1 Наличие глав
            ValidationExtensions.AddIfPresent(issues, CheckDataInsuranceCoverage(report));
            /// 0.1.2 Кадастровые работы
            ValidationExtensions.AddIfPresent(issues, CheckRecordKeyIssue(report.DebtorInfo));
            /// 0.1.3 Администратор
            ValidationExtensions.AddIfPresent(issues, CheckRecordNameIssue(report.DebtorInfo));
            return issues;
        }

        /// <summary>
        /// 0.1.1
        /// </summary>
        public static ProcedureDetails CheckDataInsuranceCoverage(ProcedureReport report)
        {
            // The missing-coverage issue is built first and returned from every failing path. The
            // method returns null only after it finds a covering record.
            ProcedureDetails missing = new ProcedureDetails();
            missing.SetProcedureName(StringTable.InsuranceMissingText());
            ProcedureDetails issue = missing;
            // A missing debtor or empty Comments counts as no coverage, not as a pass.
            if (report == null || report.DebtorInfo == null || string.IsNullOrEmpty(report.DebtorInfo.Comments))
            {
                return issue;
            }
            try
            {
                // DataInsurance.GetList turns the Comments text into insurance records, and an
                // empty result means no coverage. Any exception from parsing or from the date
                // comparison is caught below.
                List<DataInsurance> insurances = DataInsurance.GetList(report.DebtorInfo.Comments);
                if (!insurances.Any())
                {
                    return issue;
                }
                // CreatedOn is the cutoff. If it does not parse, the current time is used, so
                // cutoffDate always has a value.
                DateTime? cutoffDate = report.CreatedOn.ParseDateOrNow();
                // The check passes when at least one record ends on or after the cutoff. For
                // example, with one record ending before the creation time and one ending after
                // it, the second record matches and the method falls through to return null.
                if (!insurances.Any(insurance => insurance.EndDate >= cutoffDate))
                {
                    return issue;
                }
            }
            catch
            {
                // Without this catch, an exception would leave BuildAllIssues and stop the whole
                // run. Here it becomes the ordinary missing-coverage issue.
                return issue;
            }
            return null;
        }

        /// <summary>
        /// 0.1.2
        /// </summary>
        public static ProcedureDetails CheckRecordKeyIssue(OrderRecord record)
        {
            // Flags an order record whose Priority is null or empty. A null record is not an
            // issue.
            if (record == null || !string.IsNullOrEmpty(record.Priority))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.PriorityMissingText());
            return issue;
        }

        /// <summary>
        /// 0.1.3
        /// </summary>
        public static ProcedureDetails CheckRecordNameIssue(OrderRecord record)
        {
            // Same pattern for Status: only a present record with a null or empty Status yields
            // the issue.
            if (record == null || !string.IsNullOrEmpty(record.Status))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.StatusMissingText());
            return issue;
        }

        /// <summary>
        /// 0.4 Рыночная деятельность
        /// </summary>
        public static IEnumerable<ProcedureDetails> CollectConditionalIssues(ProcedureReport report)
        {
            // A null report returns null. Otherwise the list is returned, even when it is empty.
            List<ProcedureDetails> issues = new List<ProcedureDetails>();

            if (report == null)
            {
                return null;
            }

            // CheckDateRange runs only when AllowMultiSelect is on and the procedure number equals
            // one resource code, or when RequireSignature is on and the number equals the
            // alternative code. The number is compared exactly as stored, with no lower-casing as
            // in the IsKind tests.
            if ((AppConfig.Instance().AllowMultiSelect && report.ProcedureNumber == StringTable.CachedString956()) || (AppConfig.Instance().RequireSignature && report.ProcedureNumber == StringTable.AltProcedureNumber()))
            {
                ValidationExtensions.AddIfPresent(issues, CheckDateRange(report));
            }

            // The contact-person check runs for every non-null report, whatever the configuration.
            ValidationExtensions.AddIfPresent(issues, CheckRequiredNameParts(report));

            return issues;
        }

        /// <summary>
        /// 0.4.1
        /// </summary>
        public static ProcedureDetails CheckDateRange(ProcedureReport report)
        {
            // Without claims info or a term there is nothing to compare, so no issue is raised.
            if (report == null || report.ClaimsInfo == null || report.ClaimsInfo.GetTerm() == null)
            {
                return null;
            }
            // The base end date is read first. A non-empty extended end date replaces it, and if
            // that extended value does not parse, termEnd becomes null.
            DateTime? termEnd = report.ClaimsInfo.GetTerm().GetEndDate().ParseDateOrNull();
            if (!string.IsNullOrEmpty(report.ClaimsInfo.GetTerm().GetExtendedEndDate()))
            {
                termEnd = report.ClaimsInfo.GetTerm().GetExtendedEndDate().ParseDateOrNull();
            }
            DateTime? createdOn = report.CreatedOn.ParseDateOrNow();
            DateTime? endDate = termEnd;
            // createdOn always has a value, so the outcome turns on termEnd. The check passes only
            // when the creation date is on or before a parsed end date. A null or unparseable end
            // date produces the issue, and so does a creation date one day after the effective
            // end.
            if (createdOn.HasValue & endDate.HasValue ? createdOn.GetValueOrDefault() <= endDate.GetValueOrDefault() : false)
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.DateRangeIssueText());
            return issue;
        }

        /// <summary>
        /// 0.4.2
        /// </summary>
        public static ProcedureDetails CheckRequiredNameParts(ProcedureReport report)
        {
            // Each nested test re-reads the chain through null-conditional calls. A null report,
            // PageSettings or details object makes every value null and raises the issue. All five
            // fields (date, last name, first name, middle name and position) must be non-empty to
            // pass, and one blank field is enough to fail.
            if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetDate()))
                if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetLastName()))
                    if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetFirstName()))
                        if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetMiddleName()))
                            if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetPosition()))
                                return null;
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.ContactIncompleteText());
            return issue;
        }

        /// <summary>
        /// 1 Должник
        /// </summary>
        public static IEnumerable<ProcedureDetails> CollectEntryIssues(ProcedureReport report)
        {
            // isEmpty is null when the report, its status or the item array is missing. It is true
            // for an empty array and false otherwise.
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                ResponseBody status = report.ProcedureStatus;
                if (status == null)
                {
                    isEmpty = null;
                }
                else
                {
                    OrderInfo[] items = status.Items;
                    if (items == null)
                    {
                        isEmpty = null;
                    }
                    else
                    {
                        isEmpty = !items.Any();
                    }
                }
            }
            bool? noItems = isEmpty;
            // Null is treated like empty, so the method returns null unless there is at least one
            // item. Only then is the item array read again below without further null checks.
            if (noItems.HasValue ? noItems.GetValueOrDefault() : true)
            {
                return null;
            }

            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            foreach (OrderInfo item in report.ProcedureStatus.Items)
            {
                // Each item yields at most one combined issue, so the result holds one entry per
                // incomplete item, in array order.
                ValidationExtensions.AddIfPresent(issues, CheckEntryDetails(item));
            }
            return issues;
        }

        /// <summary>
        /// 1 Должник: Проверка одного из случаев
        /// </summary>
        public static ProcedureDetails CheckEntryDetails(OrderInfo entry)
        {
            if (entry == null)
            {
                return null;
            }
            // Fragments are joined onto this starting text with AppendSegment, which inserts the
            // separator only once the text is non-empty.
            string problems = StringTable.EmptyText();
            // An email is required only for an inactive entry. An active entry with no email adds
            // nothing.
            if (!entry.GetIsActive() && string.IsNullOrEmpty(entry.GetEmail()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.OrderEmailMissingText());
            }
            if (string.IsNullOrEmpty(entry.GetFax()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.OrderFaxMissingText());
            }
            // Because of the null-conditional chain, a missing account counts the same as a
            // missing account number.
            if (string.IsNullOrEmpty(entry?.GetAccount()?.GetNumber()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.AccountNumberMissingText());
            }
            // The bank fragment is added only when the name, the primary code and the secondary
            // code are all empty. Any one of them being present is enough to pass.
            if (string.IsNullOrEmpty(entry?.GetAccount()?.GetBank()?.GetName()))
                if (string.IsNullOrEmpty(entry?.GetAccount()?.GetBank()?.GetRequisites()?.GetPrimaryCode()))
                    if(string.IsNullOrEmpty(entry?.GetAccount()?.GetBank()?.GetRequisites()?.GetSecondaryCode()))
                        problems = ValidationExtensions.AppendSegment(problems, StringTable.BankMissingText());
            if (string.IsNullOrEmpty(entry?.GetProfile()?.GetId()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.ProfileMissingText());
            }
            // If no fragment was added, the entry passes and no issue is produced.
            if (string.IsNullOrEmpty(problems))
            {
                return null;
            }
            // The message wraps the customer name and the joined fragments in prefix, separator
            // and suffix resources. For example, with the fax and the profile id missing, the
            // middle part is the fax fragment, the AppendSegment separator, and then the profile
            // fragment.
            string message = StringTable.OrderIssuePrefix() + entry.GetCustomerName() + StringTable.OrderIssueSeparator() + problems + StringTable.IssueSuffix();
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(message);
            return issue;
        }

        /// <summary>
        /// 2 Сделки
        /// </summary>
        public static IEnumerable<ProcedureDetails> CollectRecordIssues(ProcedureReport report)
        {
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                Shipment[] shipments = report.Expenses;
                if (shipments == null)
                {
                    isEmpty = null;
                }
                else
                {
                    isEmpty = !shipments.Any();
                }
            }
            bool? noShipments = isEmpty;
            // A missing report, a null Expenses array or an empty array returns null. Otherwise
            // the shipments are read again and checked one by one.
            if (noShipments.HasValue ? noShipments.GetValueOrDefault() : true)
            {
                return null;
            }

            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            foreach (Shipment shipment in report.Expenses)
            {
                // Each shipment adds at most one issue, in array order.
                ValidationExtensions.AddIfPresent(issues, CheckContactFields(shipment));
            }
            return issues;
        }

        /// <summary>
        /// 2 Сделки: Проверка одного из случаев
        /// </summary>
        public static ProcedureDetails CheckContactFields(Shipment shipment)
        {
            if (shipment == null)
            {
                return null;
            }

            // The three shipment fields are checked independently, and each missing one adds its
            // fragment, so one shipment can report all three together.
            string problems = StringTable.EmptyText();
            if (string.IsNullOrEmpty(shipment.get_CarrierName()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.CarrierMissingText());
            }
            if (string.IsNullOrEmpty(shipment.get_Remarks()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.RemarksMissingText());
            }
            if (string.IsNullOrEmpty(shipment.get_OriginCity()))
            {
                problems = ValidationExtensions.AppendSegment(problems, StringTable.OriginMissingText());
            }
            if (string.IsNullOrEmpty(problems))
            {
                return null;
            }
            // Unlike the order-entry message, this message names no item. It holds only the
            // prefix, the joined fragments and the suffix.
            string message = StringTable.ShipmentIssuePrefix() + problems + StringTable.IssueSuffix();
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(message);
            return issue;
        }

        /// <summary>
        /// 3 Контролирующие лица
        /// </summary>
        public static IEnumerable<ProcedureDetails> CollectSectionIssues(ProcedureReport report, ReportSettings settings)
        {
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                Customer customer = report.AssetsInfo;
                if (customer == null)
                {
                    isEmpty = null;
                }
                else
                {
                    DateRangeFilter[] filters = customer.get_Notes();
                    if (filters == null)
                    {
                        isEmpty = null;
                    }
                    else
                    {
                        isEmpty = !filters.Any();
                    }
                }
            }
            bool? noFilters = isEmpty;
            // A missing customer, a null notes array or an empty array returns null before either
            // check runs. This also means CheckNoticeGroup below never receives a null or empty
            // array from here.
            if (noFilters.HasValue ? noFilters.GetValueOrDefault() : true)
            {
                return null;
            }

            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            foreach (DateRangeFilter filter in report.AssetsInfo.get_Notes())
            {
                // Each note filter is checked on its own first, and the optional group check
                // follows.
                ValidationExtensions.AddIfPresent(issues, CheckNoticeItem(filter));
            }

            // The group check depends on the settings. OtherInfoParameters must be IncomeOptions
            // or EnforcementOptions with ShowFamilyStatus set. Null settings, or any other options
            // type, skip the check.
            ReportOptions options = settings?.OtherInfoParameters;
            IncomeOptions incomeOptions = options as IncomeOptions;
            if (incomeOptions != null)
            {
                if (incomeOptions.ShowFamilyStatus)
                {
                    // The notes are read again from AssetsInfo, and the guard above has already
                    // confirmed that the array is non-empty.
                    ValidationExtensions.AddIfPresent(issues, CheckNoticeGroup(report.AssetsInfo.get_Notes()));
                }
            }
            else
            {
                EnforcementOptions enforcementOptions = options as EnforcementOptions;
                if (enforcementOptions != null && enforcementOptions.ShowFamilyStatus)
                {
                    ValidationExtensions.AddIfPresent(issues, CheckNoticeGroup(report.AssetsInfo.get_Notes()));
                }
            }
            return issues;
        }


        /// <summary>
        /// 3 Контролирующие лица: Проверка одного из случаев
        /// </summary>
        public static ProcedureDetails CheckNoticeItem(DateRangeFilter filter)
        {
            // An issue is raised only for a filter with a non-empty FirstName and no StartDate. A
            // null filter makes the first test true, so StartDate is never read on null.
            if (string.IsNullOrEmpty(filter?.FirstName) || filter.StartDate.HasValue)
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            // The message identifies the filter by its Owner, appended to a resource prefix.
            issue.SetProcedureName(StringTable.FilterIssuePrefix() + filter.Owner);
            return issue;
        }

        /// <summary>
        /// 3 Контролирующие лица: Проверка сосотава членов собрания кредиторов
        /// </summary>
        public static ProcedureDetails CheckNoticeGroup(DateRangeFilter[] filters)
        {
            // The array must be non-null, and an empty array passes at once.
            if (!filters.Any())
            {
                return null;
            }
            string owners = StringTable.EmptyText();
            // Every filter without an EndDate contributes its Owner. For example, of three
            // filters, the two that lack an end date give both owners joined by the separator.
            foreach (DateRangeFilter filter in filters)
            {
                if (!filter.EndDate.HasValue)
                {
                    owners = ValidationExtensions.AppendSegment(owners, filter.Owner);
                }
            }
            if (string.IsNullOrEmpty(owners))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.FilterListIssuePrefix() + owners);
            return issue;
        }

        /// <summary>
        /// 4 Конкурсная масса
        /// </summary>
        public static ProcedureDetails CheckFirstLevelFlag(ProcedureReport report)
        {
            // hasForms stays null whenever any link from Contact down to the form list is missing.
            bool? hasForms;
            if (report == null)
            {
                hasForms = null;
            }
            else
            {
                ScheduleSet schedules = report.Contact;
                if (schedules == null)
                {
                    hasForms = null;
                }
                else
                {
                    ScheduleSection[] sections = schedules.GetSections();
                    if (sections == null)
                    {
                        hasForms = null;
                    }
                    else
                    {
                        // The section used is the first one whose code is 11. If no section
                        // matches, hasForms is null.
                        ScheduleSection section = System.Linq.Enumerable.FirstOrDefault<ScheduleSection>(sections, item => item.GetCode() == 11);
                        if (section == null)
                        {
                            hasForms = null;
                        }
                        else
                        {
                            List<AddressForm> forms = section.GetForms();
                            if (forms == null)
                            {
                                hasForms = null;
                            }
                            else
                            {
                                hasForms = forms.Any();
                            }
                        }
                    }
                }
            }
            // GetValueOrDefault turns null into false, so the check passes only when that section
            // exists and holds at least one form. A missing contact, section or form list raises
            // the issue, even when the report is null.
            if (hasForms.GetValueOrDefault())
            {
                return null;
            }

            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.SectionMissingText());
            return issue;
        }

        /// <summary>
        /// 5 Учредитель, Среднесписочная численность
        /// </summary>
        public static ProcedureDetails CheckStatusFlags(ProcedureReport report)
        {
            // The founder flag gates the whole check. A null report or claims info gives null,
            // which ends the check just as true does. Only an explicit false goes on to inspect
            // the attachments.
            bool? flag = report?.ClaimsInfo?.IsFounderRequired();
            if (flag.HasValue ? flag.GetValueOrDefault() : true)
            {
                return null;
            }
            // noAttachments receives attachments.Any(), so true means at least one attachment
            // exists. flag is reused only to carry null into it.
            bool? noAttachments;
            if (report == null)
            {
                flag = null;
                noAttachments = flag;
            }
            else
            {
                AttachmentBatch batch = report.Address;
                if (batch == null)
                {
                    flag = null;
                    noAttachments = flag;
                }
                else
                {
                    Attachment[] attachments = batch.GetAttachments();
                    if (attachments == null)
                    {
                        flag = null;
                        noAttachments = flag;
                    }
                    else
                    {
                        noAttachments = attachments.Any();
                    }
                }
            }
            flag = noAttachments;
            // A non-empty attachment array passes. An empty array or a null link raises the issue.
            if (flag.GetValueOrDefault())
            {
                return null;
            }

            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.AttachmentsMissingText());
            return issue;
        }

        /// <summary>
        /// 6 Проект реорганизации
        /// </summary>
        public static ProcedureDetails CheckAddressAssignments(ProcedureReport report)
        {
            // The regular plan is used when GetPlan returns one, and otherwise the extended plan
            // is read. Both branches apply the same two-step rule.
            PlanDetails plan;
            bool? missing, result;
            if (report?.BankAccounts?.GetPlan() != null)
            {
                plan = report?.BankAccounts?.GetPlan();
                bool? noItems;
                if (plan == null)
                {
                    missing = null;
                    noItems = missing;
                }
                else
                {
                    EntryList manager = plan.Manager;
                    if (manager == null)
                    {
                        missing = null;
                        noItems = missing;
                    }
                    else
                    {
                        List<LineItem> items = manager.GetItems();
                        if (items == null)
                        {
                            missing = null;
                            noItems = missing;
                        }
                        else
                        {
                            noItems = !items.Any();
                        }
                    }
                }
                result = noItems;
                // No manager line items, whether null at any level or an empty list, ends the
                // check with no issue. Plan entries matter only when line items exist.
                if (result.HasValue ? result.GetValueOrDefault() : true)
                {
                    return null;
                }

                bool? hasEntries;
                if (plan == null)
                {
                    result = null;
                    hasEntries = result;
                }
                else
                {
                    MeasureEntry[] entries = plan.Entries;
                    if (entries == null)
                    {
                        result = null;
                        hasEntries = result;
                    }
                    else
                    {
                        hasEntries = entries.Any();
                    }
                }
                result = hasEntries;
                // With line items present, a non-empty Entries array passes, and a null or empty
                // array falls through to the issue.
                if (result.GetValueOrDefault())
                {
                    return null;
                }
            }
            else
            {
                // When both plans are missing, extendedPlan is null, noItems stays null, and the
                // method returns null below.
                PlanExtendedDetails extendedPlan = report?.BankAccounts?.GetExtendedPlan();
                bool? noItems;
                if (extendedPlan == null)
                {
                    missing = null;
                    noItems = missing;
                }
                else
                {
                    EntryList manager = extendedPlan.Manager;
                    if (manager == null)
                    {
                        missing = null;
                        noItems = missing;
                    }
                    else
                    {
                        List<LineItem> items = manager.GetItems();
                        if (items == null)
                        {
                            missing = null;
                            noItems = missing;
                        }
                        else
                        {
                            noItems = !items.Any();
                        }
                    }
                }
                result = noItems;
                // Same rule as for the regular plan: with no line items, no entries are demanded.
                if (result.HasValue ? result.GetValueOrDefault() : true)
                {
                    return null;
                }

                bool? hasEntries;
                if (extendedPlan == null)
                {
                    result = null;
                    hasEntries = result;
                }
                else
                {
                    MeasureEntry[] entries = extendedPlan.Entries;
                    if (entries == null)
                    {
                        result = null;
                        hasEntries = result;
                    }
                    else
                    {
                        hasEntries = entries.Any();
                    }
                }
                result = hasEntries;
                if (result.GetValueOrDefault())
                {
                    return null;
                }
            }
            // Reached only when line items exist but the chosen plan has no measure entries.
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.PlanEntriesMissingText());
            return issue;
        }

        /// <summary>
        /// 7 Заемные средства
        /// </summary>
        public static ProcedureDetails CheckMissingCodes(ProcedureReport report)
        {
            // Purchases are read from AssetsInfo. isEmpty is null at any missing level and true
            // for an empty array.
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                Customer customer = report.AssetsInfo;
                if (customer == null)
                {
                    isEmpty = null;
                }
                else
                {
                    Purchase[] purchases = customer.get_Purchases();
                    if (purchases == null)
                    {
                        isEmpty = null;
                    }
                    else
                    {
                        isEmpty = !purchases.Any();
                    }
                }
            }
            bool? noPurchases = isEmpty;
            // Only the first purchase is inspected: the issue is raised when its Code is null or
            // empty, whatever the later purchases hold. The left side of the OR short-circuits on
            // a null or empty array, so index 0 is read only when it exists.
            if ((noPurchases.HasValue ? noPurchases.GetValueOrDefault() : true) || !string.IsNullOrEmpty(report.AssetsInfo.get_Purchases()[0].Code))
            {
                return null;
            }

            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.PurchaseCodeMissingText());
            return issue;
        }

        /// <summary>
        /// 9 Активы
        /// </summary>
        public static ProcedureDetails CheckDeadlineWindow(ProcedureReport report)
        {
            // A blank page-settings date, or one that does not parse, ends the check without an
            // issue.
            if (string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetDate()))
            {
                return null;
            }
            DateTime date;
            if (!DateTime.TryParse(report.PageSettings.GetDetails().GetDate(), out date))
            {
                return null;
            }

            // The deadline is the parsed date plus two calendar months and then 60 days. AddMonths
            // clamps to the end of a shorter month, so the 31st moved into a 30-day month lands on
            // the 30th before the 60 days are added.
            DateTime deadline = date.AddMonths(2);
            date = deadline.AddDays(60.0);
            // CreatedOn falls back to the current time, so createdOn always has a value. A report
            // created on or before the deadline passes.
            DateTime? createdOn = report.CreatedOn.ParseDateOrNow();
            deadline = date;
            if (createdOn.HasValue ? createdOn.GetValueOrDefault() <= deadline : false)
            {
                return null;
            }

            // Past the deadline, the report still passes if Reimbursements has at least one
            // primary item. A missing group, a null array or an empty array raises the issue.
            ItemGroups groups = report.Reimbursements;
            bool? missing, hasItems;
            if (groups == null)
            {
                missing = null;
                hasItems = missing;
            }
            else
            {
                ItemDetails[] items = groups.GetPrimaryItems();
                if (items == null)
                {
                    missing = null;
                    hasItems = missing;
                }
                else
                {
                    hasItems = items.Any();
                }
            }
            missing = hasItems;
            if (missing.GetValueOrDefault())
            {
                return null;
            }

            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.DeadlineIssueText());
            return issue;
        }

        /// <summary>
        /// 10 Конкурсная масса
        /// </summary>
        public static ProcedureDetails CheckPlanMeasures(ProcedureReport report)
        {
            // Without a preview or a measure block there is nothing to check.
            if (report?.BankAccounts?.GetPreview()?.GetMeasureBlock() == null)
            {
                return null;
            }

            DateTime date;
            // A block date that parses passes at once. The name and the measures are examined only
            // when the date is blank or unreadable.
            if (DateTime.TryParse(report.BankAccounts.GetPreview().GetMeasureBlock().GetDate(), out date))
            {
                return null;
            }

            string name = report.BankAccounts.GetPreview().GetMeasureBlock().GetName();  // 10.1.3.2.Наименование
            OBVEVO.Domain.ManagerReportPreview.RestructuringPlan.Measure[] measures = report.BankAccounts.GetPreview().GetMeasureBlock().GetMeasures();
            // With no readable date, a block with a blank name and no measures is left alone. A
            // non-blank name or at least one measure produces the issue. For example, an
            // unparseable date, an empty name and two measures give the issue.
            if (string.IsNullOrWhiteSpace(name) && (measures == null || measures.Length==0))
            {
                return null;
            }

            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(StringTable.PlanMeasuresIssueText());
            return issue;
        }
    }
}
