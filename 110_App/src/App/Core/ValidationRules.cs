/*
 * Checks a procedure report for missing or out-of-range data and returns one ProcedureDetails per
 * problem, with the problem text stored as the procedure name. BuildAllIssues drives the run: it
 * calls section collectors, which return a list or null, and single checks, which return an issue
 * or null, and passes each result through ValidationExtensions so that nulls are dropped. Which
 * checks run depends on the report's procedure kind, on application configuration flags and on the
 * report settings. Per-item checks combine several missing fields into one message with
 * AppendSegment.
 */
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Domain.Manager;

namespace App.Core
{
    /// <summary>
    /// All members are static and read only their arguments, so any check can be called directly
    /// without building the whole list.
    /// </summary>
    public class ValidationRules
    {
        /// <summary>
        /// The order of the calls fixes the order of issues in the returned list, and the list
        /// never contains null.
        /// </summary>
        public static List<ProcedureDetails> BuildAllIssues(BankCards.ProcedureReport report, BankCards.ReportSettings settings)
        {
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            // With a null report, every collector returns null, CheckStatusFlags returns null and
            // neither kind branch runs. CheckFirstLevelFlag still reports its missing-section
            // issue, so the list holds exactly that one entry.
            global::App.Core.ValidationExtensions.AddAllIfPresent(issues, CollectCoreIssues(report));
            global::App.Core.ValidationExtensions.AddAllIfPresent(issues, CollectDerivedIssues(report));
            global::App.Core.ValidationExtensions.AddAllIfPresent(issues, CollectConditionalIssues(report));
            global::App.Core.ValidationExtensions.AddAllIfPresent(issues, CollectEntryIssues(report));
            global::App.Core.ValidationExtensions.AddAllIfPresent(issues, CollectRecordIssues(report));
            global::App.Core.ValidationExtensions.AddAllIfPresent(issues, CollectSectionIssues(report, settings));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckFirstLevelFlag(report));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckStatusFlags(report));
            // Plan entries and the first purchase code are validated only for reports whose
            // lower-cased procedure number matches the kind-one or kind-two code.
            if (global::App.Core.ValidationExtensions.IsKindOneOrTwo(report))
            {
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckAddressAssignments(report));
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckMissingCodes(report));
            }
            // This test is independent of the previous branch. Kind-three reports get the deadline
            // and plan-measure checks.
            if (global::App.Core.ValidationExtensions.IsKindThree(report))
            {
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckDeadlineWindow(report));
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckPlanMeasures(report));
            }
            return issues;
        }
        public static IEnumerable<ProcedureDetails> CollectCoreIssues(BankCards.ProcedureReport report)
        {
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            // Returns null rather than the empty list when the report or its customer data is
            // missing, and the caller treats both cases alike.
            if (report == null || report.AssetsInfo == null)
            {
                return null;
            }
            // Each of the four calls tests one customer contact field and adds at most one issue,
            // in the order email, website, mobile, fax.
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckFirstIdentifier(report.AssetsInfo));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckSecondIdentifier(report.AssetsInfo));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckThirdIdentifier(report.AssetsInfo));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckFourthIdentifier(report.AssetsInfo));
            return issues;
        }
        public static ProcedureDetails CheckFirstIdentifier(BankCards.Customer customer)
        {
            // Passes for a null customer or a filled email. The issue exists only for a present
            // customer whose email is null or empty.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Email()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.EmailMissingText());
            return issue;
        }
        public static ProcedureDetails CheckSecondIdentifier(BankCards.Customer customer)
        {
            // Same rule for the website field.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Website()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.WebsiteMissingText());
            return issue;
        }
        public static ProcedureDetails CheckThirdIdentifier(BankCards.Customer customer)
        {
            // Same rule for the mobile field.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Mobile()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.MobileMissingText());
            return issue;
        }
        public static ProcedureDetails CheckFourthIdentifier(BankCards.Customer customer)
        {
            // Same rule for the fax field.
            if (customer == null || !string.IsNullOrEmpty(customer.get_Fax()))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.FaxMissingText());
            return issue;
        }
        public static IEnumerable<ProcedureDetails> CollectDerivedIssues(BankCards.ProcedureReport report)
        {
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            // The guard is on AssetsInfo, yet the three checks read DebtorInfo and CreatedOn. When
            // AssetsInfo is missing, none of them runs.
            if (report == null || report.AssetsInfo == null)
            {
                return null;
            }
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckDataInsuranceCoverage(report));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckRecordKeyIssue(report.DebtorInfo));
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckRecordNameIssue(report.DebtorInfo));
            return issues;
        }
        public static ProcedureDetails CheckDataInsuranceCoverage(BankCards.ProcedureReport report)
        {
            // The missing-coverage issue is prepared up front and returned on every failure path,
            // exceptions included. Null comes back only after a covering record is found.
            ProcedureDetails missing = new ProcedureDetails();
            missing.SetProcedureName(App.Resources.StringTable.InsuranceMissingText());
            ProcedureDetails issue = missing;
            // An absent debtor or empty Comments is treated as no coverage.
            if (report == null || report.DebtorInfo == null || string.IsNullOrEmpty(report.DebtorInfo.Comments))
            {
                return issue;
            }
            try
            {
                // Insurance records are parsed from the Comments text, and an empty result means
                // no coverage.
                List<DataInsurance> insurances = global::OBVEVO.Domain.Manager.DataInsurance.GetList(report.DebtorInfo.Comments);
                if (!insurances.Any())
                {
                    return issue;
                }
                // The cutoff is the report's creation date, or the current time if CreatedOn does
                // not parse.
                System.DateTime? cutoffDate = global::App.Core.ValidationExtensions.ParseDateOrNow(report.CreatedOn);
                // Coverage needs at least one record whose EndDate is on or after the cutoff. A
                // record ending one day before the creation date does not count.
                if (!insurances.Any(insurance => insurance.EndDate >= cutoffDate))
                {
                    return issue;
                }
            }
            catch
            {
                // Any exception from parsing or comparing ends in the ordinary issue instead of
                // propagating out of BuildAllIssues.
                return issue;
            }
            return null;
        }
        public static ProcedureDetails CheckRecordKeyIssue(Reports2.OrderRecord record)
        {
            // An order record with an empty Priority is flagged, while a missing record is not.
            if (record == null || !string.IsNullOrEmpty(record.Priority))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.PriorityMissingText());
            return issue;
        }
        public static ProcedureDetails CheckRecordNameIssue(Reports2.OrderRecord record)
        {
            // Same pattern for Status: only a present record with a null or empty Status yields
            // the issue.
            if (record == null || !string.IsNullOrEmpty(record.Status))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.StatusMissingText());
            return issue;
        }
        public static IEnumerable<ProcedureDetails> CollectConditionalIssues(BankCards.ProcedureReport report)
        {
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            if (report == null)
            {
                return null;
            }
            // && binds tighter than ||, so this reads as AllowMultiSelect with the number equal to
            // the first code, or RequireSignature with the number equal to the alternative code.
            // The number is compared as stored, with no lower-casing.
            if (global::AmaCore.AppConfig.Instance().AllowMultiSelect && report.ProcedureNumber == App.Resources.StringTable.CachedString956() || global::AmaCore.AppConfig.Instance().RequireSignature && report.ProcedureNumber == App.Resources.StringTable.AltProcedureNumber())
            {
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckDateRange(report));
            }
            // The contact-person check runs for every non-null report.
            global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckRequiredNameParts(report));
            return issues;
        }
        public static ProcedureDetails CheckDateRange(BankCards.ProcedureReport report)
        {
            // There is nothing to compare without claims info or a term, so no issue is raised.
            if (report == null || report.ClaimsInfo == null || report.ClaimsInfo.GetTerm() == null)
            {
                return null;
            }
            // When the extended end date is non-empty, it overrides the base end date. If it is
            // non-empty but unparseable, termEnd becomes null.
            System.DateTime? termEnd = global::App.Core.ValidationExtensions.ParseDateOrNull(report.ClaimsInfo.GetTerm().GetEndDate());
            if (!string.IsNullOrEmpty(report.ClaimsInfo.GetTerm().GetExtendedEndDate()))
            {
                termEnd = global::App.Core.ValidationExtensions.ParseDateOrNull(report.ClaimsInfo.GetTerm().GetExtendedEndDate());
            }
            System.DateTime? createdOn = global::App.Core.ValidationExtensions.ParseDateOrNow(report.CreatedOn);
            System.DateTime? endDate = termEnd;
            // Passes only when the creation date, which ParseDateOrNow never leaves null, is on or
            // before a parsed end date. For example, a missing end date gives null, the condition
            // is false and the issue is returned. A creation date one day after the end also gives
            // the issue.
            if (createdOn.HasValue & endDate.HasValue ? createdOn.GetValueOrDefault() <= endDate.GetValueOrDefault() : false)
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.DateRangeIssueText());
            return issue;
        }
        public static ProcedureDetails CheckRequiredNameParts(BankCards.ProcedureReport report)
        {
            // All five page-settings details must be non-empty: date, last name, first name,
            // middle name and position. A null report, PageSettings or details object leaves every
            // value null, so the issue is raised.
            if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetDate()))
            {
                if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetLastName()))
                {
                    if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetFirstName()))
                    {
                        if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetMiddleName()))
                        {
                            if (!string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetPosition()))
                            {
                                return null;
                            }
                        }
                    }
                }
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.ContactIncompleteText());
            return issue;
        }
        public static IEnumerable<ProcedureDetails> CollectEntryIssues(BankCards.ProcedureReport report)
        {
            // isEmpty is null for a missing report, status or item array. It is true for an empty
            // array and false otherwise.
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                BankCards.ResponseBody status = report.ProcedureStatus;
                if (status == null)
                {
                    isEmpty = null;
                }
                else
                {
                    global::App.Forms2.OrderInfo[] items = status.Items;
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
            // Null counts as empty here, so processing continues only when there is at least one
            // item. The item array is then read again directly, already known to be non-null.
            if (noItems.HasValue ? noItems.GetValueOrDefault() : true)
            {
                return null;
            }
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            foreach (global::App.Forms2.OrderInfo item in report.ProcedureStatus.Items)
            {
                // Each item yields at most one issue, and issues follow array order.
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckEntryDetails(item));
            }
            return issues;
        }
        public static ProcedureDetails CheckEntryDetails(global::App.Forms2.OrderInfo entry)
        {
            if (entry == null)
            {
                return null;
            }
            // Fragments are appended to this starting text, and AppendSegment adds the separator
            // only once the text is non-empty.
            string problems = App.Resources.StringTable.EmptyText();
            // Only inactive entries need an email.
            if (!entry.GetIsActive() && string.IsNullOrEmpty(entry.GetEmail()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.OrderEmailMissingText());
            }
            if (string.IsNullOrEmpty(entry.GetFax()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.OrderFaxMissingText());
            }
            // A missing account counts as a missing account number.
            if (string.IsNullOrEmpty(entry?.GetAccount()?.GetNumber()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.AccountNumberMissingText());
            }
            // The bank fragment needs all three of name, primary code and secondary code to be
            // empty. One of them being present is enough to pass.
            if (string.IsNullOrEmpty(entry?.GetAccount()?.GetBank()?.GetName()))
            {
                if (string.IsNullOrEmpty(entry?.GetAccount()?.GetBank()?.GetRequisites()?.GetPrimaryCode()))
                {
                    if (string.IsNullOrEmpty(entry?.GetAccount()?.GetBank()?.GetRequisites()?.GetSecondaryCode()))
                    {
                        problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.BankMissingText());
                    }
                }
            }
            // A missing profile, or a profile with an empty id, adds the profile fragment.
            if (string.IsNullOrEmpty(entry?.GetProfile()?.GetId()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.ProfileMissingText());
            }
            // An entry with no fragments added passes and yields no issue.
            if (string.IsNullOrEmpty(problems))
            {
                return null;
            }
            // The message layout is prefix, customer name, separator, joined fragments, suffix.
            // For example, an inactive entry with no email and no fax gives the email fragment,
            // the AppendSegment separator and then the fax fragment, between the separator and
            // suffix resources.
            string message = App.Resources.StringTable.OrderIssuePrefix() + entry.GetCustomerName() + App.Resources.StringTable.OrderIssueSeparator() + problems + App.Resources.StringTable.IssueSuffix();
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(message);
            return issue;
        }
        public static IEnumerable<ProcedureDetails> CollectRecordIssues(BankCards.ProcedureReport report)
        {
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                BankCards.Shipment[] shipments = report.Expenses;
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
            // Returns null unless Expenses holds at least one shipment, whether the report, the
            // array or its contents are missing.
            if (noShipments.HasValue ? noShipments.GetValueOrDefault() : true)
            {
                return null;
            }
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            foreach (BankCards.Shipment shipment in report.Expenses)
            {
                // Each shipment adds at most one issue, in array order.
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckContactFields(shipment));
            }
            return issues;
        }
        public static ProcedureDetails CheckContactFields(BankCards.Shipment shipment)
        {
            if (shipment == null)
            {
                return null;
            }
            // The three shipment fields are checked independently. Each missing field adds a
            // fragment, so one shipment can list all three.
            string problems = App.Resources.StringTable.EmptyText();
            if (string.IsNullOrEmpty(shipment.get_CarrierName()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.CarrierMissingText());
            }
            if (string.IsNullOrEmpty(shipment.get_Remarks()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.RemarksMissingText());
            }
            if (string.IsNullOrEmpty(shipment.get_OriginCity()))
            {
                problems = global::App.Core.ValidationExtensions.AppendSegment(problems, App.Resources.StringTable.OriginMissingText());
            }
            if (string.IsNullOrEmpty(problems))
            {
                return null;
            }
            // The shipment message has no item name, only the prefix, the fragments and the
            // suffix.
            string message = App.Resources.StringTable.ShipmentIssuePrefix() + problems + App.Resources.StringTable.IssueSuffix();
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(message);
            return issue;
        }
        public static IEnumerable<ProcedureDetails> CollectSectionIssues(BankCards.ProcedureReport report, BankCards.ReportSettings settings)
        {
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                BankCards.Customer customer = report.AssetsInfo;
                if (customer == null)
                {
                    isEmpty = null;
                }
                else
                {
                    global::App.Browser.DateRangeFilter[] filters = customer.get_Notes();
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
            // A missing customer, a null notes array or an empty array returns null before any
            // check. This also ensures that CheckNoticeGroup below gets a non-empty array.
            if (noFilters.HasValue ? noFilters.GetValueOrDefault() : true)
            {
                return null;
            }
            List<ProcedureDetails> issues = new List<ProcedureDetails>();
            foreach (global::App.Browser.DateRangeFilter filter in report.AssetsInfo.get_Notes())
            {
                // Each note filter is checked on its own first, and the group check follows if it
                // is enabled.
                global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckNoticeItem(filter));
            }
            // The group check depends on the settings type. IncomeOptions or EnforcementOptions
            // with ShowFamilyStatus set enables it, and null settings or any other options type
            // skip it.
            global::Reports2.ReportOptions options = settings?.OtherInfoParameters;
            global::App.Browser.IncomeOptions incomeOptions = options as global::App.Browser.IncomeOptions;
            if (incomeOptions != null)
            {
                if (incomeOptions.ShowFamilyStatus)
                {
                    global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckNoticeGroup(report.AssetsInfo.get_Notes()));
                }
            }
            else
            {
                global::App.Browser.EnforcementOptions enforcementOptions = options as global::App.Browser.EnforcementOptions;
                if (enforcementOptions != null && enforcementOptions.ShowFamilyStatus)
                {
                    global::App.Core.ValidationExtensions.AddIfPresent(issues, CheckNoticeGroup(report.AssetsInfo.get_Notes()));
                }
            }
            return issues;
        }
        public static ProcedureDetails CheckNoticeItem(global::App.Browser.DateRangeFilter filter)
        {
            // An issue is raised only for a filter with a non-empty FirstName and no StartDate.
            // The null-conditional first test also short-circuits before StartDate is read on a
            // null filter.
            if (string.IsNullOrEmpty(filter?.FirstName) || filter.StartDate.HasValue)
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            // The message identifies the filter by its Owner.
            issue.SetProcedureName(string.Concat(App.Resources.StringTable.FilterIssuePrefix(), filter.Owner));
            return issue;
        }
        public static ProcedureDetails CheckNoticeGroup(global::App.Browser.DateRangeFilter[] filters)
        {
            // The array must be non-null, and an empty array passes at once.
            if (!filters.Any())
            {
                return null;
            }
            string owners = App.Resources.StringTable.EmptyText();
            foreach (global::App.Browser.DateRangeFilter filter in filters)
            {
                // Every filter without an EndDate contributes its Owner. For example, of three
                // filters, the two without an end date produce both owners joined by the
                // separator.
                if (!filter.EndDate.HasValue)
                {
                    owners = global::App.Core.ValidationExtensions.AppendSegment(owners, filter.Owner);
                }
            }
            if (string.IsNullOrEmpty(owners))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(string.Concat(App.Resources.StringTable.FilterListIssuePrefix(), owners));
            return issue;
        }
        public static ProcedureDetails CheckFirstLevelFlag(BankCards.ProcedureReport report)
        {
            // hasForms stays null if any link from Contact down to the form list is missing.
            bool? hasForms;
            if (report == null)
            {
                hasForms = null;
            }
            else
            {
                global::App.Forms2.ScheduleSet schedules = report.Contact;
                if (schedules == null)
                {
                    hasForms = null;
                }
                else
                {
                    global::App.Forms2.ScheduleSection[] sections = schedules.GetSections();
                    if (sections == null)
                    {
                        hasForms = null;
                    }
                    else
                    {
                        // The section used is the first one with code 11. If none has it, hasForms
                        // stays null.
                        global::App.Forms2.ScheduleSection section = sections.FirstOrDefault(item => item.GetCode() == 11);
                        if (section == null)
                        {
                            hasForms = null;
                        }
                        else
                        {
                            List<global::App.Forms2.AddressForm> forms = section.GetForms();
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
            // Null becomes false, so only an existing section with at least one form passes. Any
            // missing link raises the issue, even with a null report.
            if (hasForms.GetValueOrDefault())
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.SectionMissingText());
            return issue;
        }
        public static ProcedureDetails CheckStatusFlags(BankCards.ProcedureReport report)
        {
            // A null report or claims info makes the founder flag null, which ends the check with
            // no issue just as true does. Attachments are inspected only when the flag is
            // explicitly false.
            bool? flag = report?.ClaimsInfo?.IsFounderRequired();
            if (flag.HasValue ? flag.GetValueOrDefault() : true)
            {
                return null;
            }
            // noAttachments receives attachments.Any(), so true means at least one attachment
            // exists. flag is reused only to carry null.
            bool? noAttachments;
            if (report == null)
            {
                flag = null;
                noAttachments = flag;
            }
            else
            {
                global::App.Forms2.AttachmentBatch batch = report.Address;
                if (batch == null)
                {
                    flag = null;
                    noAttachments = flag;
                }
                else
                {
                    global::Reports2.Attachment[] attachments = batch.GetAttachments();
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
            // Passes on a non-empty attachment array. Null links give false and raise the issue, so
            // only an empty or null-linked batch reaches the message.
            if (flag.GetValueOrDefault())
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.AttachmentsMissingText());
            return issue;
        }
        public static ProcedureDetails CheckAddressAssignments(BankCards.ProcedureReport report)
        {
            global::App.Forms2.PlanDetails plan;
            bool? missing, result;
            // The regular plan is used when GetPlan returns one. Otherwise the extended plan is
            // read under the same rule.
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
                    global::App.Forms2.EntryList manager = plan.Manager;
                    if (manager == null)
                    {
                        missing = null;
                        noItems = missing;
                    }
                    else
                    {
                        List<global::App.Forms2.LineItem> items = manager.GetItems();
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
                // No line items on the plan manager, whether null at any level or an empty list,
                // means there is nothing to check, and the method returns null.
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
                    global::App.Forms2.MeasureEntry[] entries = plan.Entries;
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
                // With line items present, a non-empty Entries array passes, and null or empty
                // entries lead to the issue.
                if (result.GetValueOrDefault())
                {
                    return null;
                }
            }
            else
            {
                // If both plans are missing, extendedPlan is null, noItems stays null, and the
                // check returns null below.
                global::App.Forms2.PlanExtendedDetails extendedPlan = report?.BankAccounts?.GetExtendedPlan();
                bool? noItems;
                if (extendedPlan == null)
                {
                    missing = null;
                    noItems = missing;
                }
                else
                {
                    global::App.Forms2.EntryList manager = extendedPlan.Manager;
                    if (manager == null)
                    {
                        missing = null;
                        noItems = missing;
                    }
                    else
                    {
                        List<global::App.Forms2.LineItem> items = manager.GetItems();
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
                // Same rule as for the regular plan: entries are demanded only when line items
                // exist.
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
                    global::App.Forms2.MeasureEntry[] entries = extendedPlan.Entries;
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
            // Reached only when line items exist and the chosen plan has no entries.
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.PlanEntriesMissingText());
            return issue;
        }
        public static ProcedureDetails CheckMissingCodes(BankCards.ProcedureReport report)
        {
            // isEmpty is null for a missing report, customer or purchase array, and true for an
            // empty array.
            bool? isEmpty;
            if (report == null)
            {
                isEmpty = null;
            }
            else
            {
                BankCards.Customer customer = report.AssetsInfo;
                if (customer == null)
                {
                    isEmpty = null;
                }
                else
                {
                    global::App.Forms2.Purchase[] purchases = customer.get_Purchases();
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
            // Only the first purchase matters: the issue appears when its Code is null or empty.
            // The left operand short-circuits on a null or empty array, so index 0 is read only
            // when it exists.
            if ((noPurchases.HasValue ? noPurchases.GetValueOrDefault() : true) || !string.IsNullOrEmpty(report.AssetsInfo.get_Purchases()[0].Code))
            {
                return null;
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.PurchaseCodeMissingText());
            return issue;
        }
        public static ProcedureDetails CheckDeadlineWindow(global::BankCards.ProcedureReport report)
        {
            // A missing or unparseable page-settings date means the check does not run.
            if (string.IsNullOrEmpty(report?.PageSettings?.GetDetails()?.GetDate()))
            {
                return null;
            }
            System.DateTime date;
            if (!System.DateTime.TryParse(report.PageSettings.GetDetails().GetDate(), out date))
            {
                return null;
            }
            // The deadline is the parsed date plus two months plus 60 days. AddMonths keeps the
            // day of the month where possible and otherwise clamps, so the 31st carried into a
            // 30-day month becomes the 30th before the days are added.
            System.DateTime deadline = date.AddMonths(2);
            date = deadline.AddDays(60d);
            System.DateTime? createdOn = global::App.Core.ValidationExtensions.ParseDateOrNow(report.CreatedOn);
            deadline = date;
            // Reports created on or before the deadline pass. CreatedOn falls back to the current
            // time, so createdOn always has a value.
            if (createdOn.HasValue ? createdOn.GetValueOrDefault() <= deadline : false)
            {
                return null;
            }
            // Past the deadline, the report still passes when Reimbursements has at least one
            // primary item. A missing group, or a null or empty array, raises the issue.
            global::App.Forms2.ItemGroups groups = report.Reimbursements;
            bool? missing, hasItems;
            if (groups == null)
            {
                missing = null;
                hasItems = missing;
            }
            else
            {
                global::App.Forms2.ItemDetails[] items = groups.GetPrimaryItems();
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
            issue.SetProcedureName(App.Resources.StringTable.DeadlineIssueText());
            return issue;
        }
        public static ProcedureDetails CheckPlanMeasures(global::BankCards.ProcedureReport report)
        {
            // Without a preview or a measure block there is nothing to check.
            if (report?.BankAccounts?.GetPreview()?.GetMeasureBlock() == null)
            {
                return null;
            }
            System.DateTime date;
            // A parseable block date is enough to pass, and the remaining tests run only when the
            // date is blank or unreadable.
            if (System.DateTime.TryParse(report.BankAccounts.GetPreview().GetMeasureBlock().GetDate(), out date))
            {
                return null;
            }
            string name = report.BankAccounts.GetPreview().GetMeasureBlock().GetName();
            global::OBVEVO.Domain.ManagerReportPreview.RestructuringPlan.Measure[] measures = report.BankAccounts.GetPreview().GetMeasureBlock().GetMeasures();
            // With an unreadable or blank date, a block with a blank name and no measures is left
            // alone. A non-blank name or any measure produces the issue. For example, an
            // unparseable date, a blank name and one measure give the issue.
            if (string.IsNullOrWhiteSpace(name))
            {
                if (measures == null || measures.Length == 0)
                {
                    return null;
                }
            }
            ProcedureDetails issue = new ProcedureDetails();
            issue.SetProcedureName(App.Resources.StringTable.PlanMeasuresIssueText());
            return issue;
        }
    }
}
