/*
 * Turns the contract rows of a procedure into a ResponseBody. It produces one OrderInfo per
 * contract not created after the optional date, plus payment totals split into one-time, annual,
 * quarterly and other. Rows come either from ContractRepository by procedure id or from a
 * context's Documents. Each row's own amount is bucketed by Sequence and Quantity. Additional
 * contracts, stored as JSON in the row's Phone column, add their parsed amounts by payment type
 * and regularity. The same parsed list feeds that row's tags and their notes. Any total that stays
 * zero leaves its summary field unset.
 */
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using BankCards;
using CreditorRegistry;
using DataSync;
using Newtonsoft.Json;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Reports2
{
    public class SummaryBuilder
    {
        public static ResponseBody BuildSummary(Guid procedureId, DateTime? date = null)
        {
            ManagerProcedureTeamDataSet contracts = ContractRepository.LoadContractSet(procedureId, null);
            return BuildFromContracts(contracts, date);
        }

        public static ResponseBody BuildSummary(PersonalPropertyContext context, DateTime? date = null)
        {
            return BuildFromContracts(context.Documents, date);
        }

        private static ResponseBody BuildFromContracts(ManagerProcedureTeamDataSet contracts, DateTime? date)
        {
            ResponseBody summary = new ResponseBody();
            // Items starts as an empty array, so callers get a non-null array even when the table
            // has no rows and the method returns early.
            summary.Items = new OrderInfo[0];
            if (!contracts.TeamTable.Any())
                return summary;

            List<OrderInfo> items = new List<OrderInfo>();
            decimal otherTotal = 0m;
            decimal quarterlyTotal = 0m;
            decimal annualTotal = 0m;
            decimal oneTimeTotal = 0m;

            foreach (ManagerProcedureTeamDataSet.TeamRow contract in contracts.TeamTable)
            {
                // Rows created after date are skipped entirely and count toward neither the items
                // nor the totals. Rows without CreatedAt, and every row when no date is given, are
                // kept.
                if (!contract.IsCreatedAtNull() && date.HasValue && contract.CreatedAt > date.Value)
                    continue;

                string name;
                // Inactive rows show name, title and description joined by ContractNameSeparator,
                // while active rows show the name only. Null parts become empty strings, so the
                // separators still appear, and the result is trimmed later.
                if (!contract.IsActive)
                {
                    string title = !contract.IsTitleNull() ? contract.Title : string.Empty;
                    string description = !contract.IsDescriptionNull() ? contract.Description : string.Empty;
                    name = (!contract.IsNameNull() ? contract.Name : string.Empty) + StringTable.ContractNameSeparator() + title + StringTable.ContractNameSeparator() + description;
                }
                else
                {
                    name = !contract.IsNameNull() ? contract.Name : string.Empty;
                }

                IEnumerable<AdditionalContractInfo> additional = null;
                // The Phone column holds a JSON array of additional contracts. It is parsed once
                // here and reused for both the totals and the tags.
                if (!contract.IsPhoneNull() && !string.IsNullOrEmpty(contract.Phone))
                    additional = JsonConvert.DeserializeObject<IEnumerable<AdditionalContractInfo>>(contract.Phone);

                // A null Sequence is written back to the row itself as 0, so the row then falls
                // into the Quantity-based buckets below.
                if (contract.IsSequenceNull())
                    contract.Sequence = 0;

                decimal amount = !contract.IsAmountNull() ? contract.Amount : 0m;
                // Sequence 1 adds to the one-time total. Sequence 0 splits by Quantity: 2 goes to
                // annual, 1 to quarterly, and null or any other value to other. Other Sequence
                // values add to no total. For example, Sequence 0, Quantity 2 and Amount 500 adds
                // 500 to annualTotal.
                if (contract.Sequence == 1)
                {
                    oneTimeTotal += amount;
                }
                else if (contract.Sequence == 0)
                {
                    if (!contract.IsQuantityNull() && contract.Quantity == 2)
                        annualTotal += amount;
                    else if (!contract.IsQuantityNull() && contract.Quantity == 1)
                        quarterlyTotal += amount;
                    else
                        otherTotal += amount;
                }

                if (additional != null)
                {
                    foreach (AdditionalContractInfo info in additional)
                    {
                        decimal infoAmount;
                        // Additional amounts that do not parse as a decimal under the current
                        // culture are skipped and count toward no total.
                        if (!decimal.TryParse(info.Amount, out infoAmount))
                            continue;

                        // Payment type and regularity are compared with codes from RecordHelper. A
                        // payment type matching neither the one-time nor the periodic code adds
                        // nothing.
                        if (info.PaymentType == RecordHelper.GetPaymentMethodCode(RecordHelper.PaymentMethod.OneTime))
                        {
                            oneTimeTotal += infoAmount;
                        }
                        else if (info.PaymentType == RecordHelper.GetPaymentMethodCode(RecordHelper.PaymentMethod.Periodic))
                        {
                            if (info.Regularity == RecordHelper.GetPaymentFrequencyCode(RecordHelper.PaymentFrequency.Annual))
                                annualTotal += infoAmount;
                            else if (info.Regularity == RecordHelper.GetPaymentFrequencyCode(RecordHelper.PaymentFrequency.Quarterly))
                                quarterlyTotal += infoAmount;
                            else
                                otherTotal += infoAmount;
                        }
                    }
                }

                OrderInfo item = new OrderInfo();
                item.SetNumber(contract.IsActive ? StringTable.ActiveContractTitle() : StringTable.InactiveContractTitle());
                item.SetPhone(!contract.IsCategoryNull() ? contract.Category : string.Empty);
                item.SetCustomerName(name.Trim());
                item.SetEmail(contract.IsActive && !contract.IsCommentNull() ? contract.Comment : string.Empty);

                Order order = new Order();
                order.OrderNumber = !contract.IsCodeNull() ? contract.Code : string.Empty;
                order.CustomerName = !contract.IsTagNull() ? contract.Tag : string.Empty;
                order.Status = !contract.IsCreatedAtNull() ? DateFormatter.FormatDate(contract.CreatedAt) : string.Empty;

                OrderItem orderItem = new OrderItem();
                orderItem.Sku = !contract.IsExpiresAtNull() ? DateFormatter.FormatDate(contract.ExpiresAt) : string.Empty;

                Product product = new Product();
                product.Name = !contract.IsUpdatedAtNull() ? DateFormatter.FormatDate(contract.UpdatedAt) : string.Empty;
                product.Description = !contract.IsPathNull() ? contract.Path : string.Empty;
                orderItem.Product = product;

                order.Item = orderItem;
                order.Remarks = ContractRepository.BuildAddressWithAdditionalContracts(contract);
                // Tags are built only when Phone is not DB-null. A Phone that is present but empty
                // leaves additional null, so the builder returns an empty array.
                order.Tags = contract.IsPhoneNull() ? new Tag[0] : BuildAdditionalContractTags(additional, contract);
                order.Comment = ContractRepository.BuildTerminationAgreementText(contract);
                item.SetAccount(order);

                ReportColumns columns = new ReportColumns();
                // Amount and Quantity are shown here as raw text, independent of the bucketing
                // above.
                columns.Code = !contract.IsAmountNull() ? Convert.ToString(contract.Amount) : string.Empty;
                columns.Label = !contract.IsQuantityNull() ? Convert.ToString(contract.Quantity) : string.Empty;
                columns.Description = !contract.IsReferenceNull() ? contract.Reference : string.Empty;
                columns.Unit = ContractRepository.BuildPaymentText(contract).Trim();
                item.SetProfile(columns);

                item.SetComment(ContractRepository.BuildShortName(contract));
                item.SetFax(!contract.IsStatusNull() ? contract.Status : string.Empty);
                item.SetTag(!contract.IsStartDateNull() ? DateFormatter.FormatDate(contract.StartDate) : string.Empty);
                item.SetIsActive(!contract.IsActive);
                items.Add(item);
            }

            summary.Items = items.ToArray();
            // Each total is formatted into its own field only when it is non-zero, so a negative
            // total is still shown. For example, a single one-time amount of 300 fills Status and
            // leaves Code, Message and Timestamp unset.
            if (otherTotal != 0m)
                summary.Code = string.Format(StringTable.RegularPaymentsTotalFormat(), otherTotal);
            if (quarterlyTotal != 0m)
                summary.Message = string.Format(StringTable.QuarterlyPaymentsTotalFormat(), quarterlyTotal);
            if (annualTotal != 0m)
                summary.Timestamp = string.Format(StringTable.AnnualPaymentsTotalFormat(), annualTotal);
            if (oneTimeTotal != 0m)
                summary.Status = string.Format(StringTable.OneTimePaymentsTotalFormat(), oneTimeTotal);
            return summary;
        }

        /// <summary>
        /// Produces one tag per additional contract. The label holds the contract's number, date
        /// and derived note, and the value holds the trimmed amount text. A null list yields an
        /// empty array.
        /// </summary>
        private static Tag[] BuildAdditionalContractTags(IEnumerable<AdditionalContractInfo> additional, ManagerProcedureTeamDataSet.TeamRow contract)
        {
            List<Tag> tags = new List<Tag>();
            if (additional != null)
            {
                foreach (AdditionalContractInfo info in additional)
                {
                    Tag tag = new Tag();
                    tag.Label = string.Format(StringTable.AdditionalContractTagFormat(), info.NumberContract, info.DateContract, BuildAdditionalContractNote(info, contract));
                    tag.Value = ContractRepository.BuildPaymentAmountText(info.Amount, info.PaymentType, info.Regularity).Trim();
                    tags.Add(tag);
                }
            }
            return tags.ToArray();
        }

        /// <summary>
        /// Builds a note from up to two parts. The amount-change part appears when the contract
        /// amount and the additional amount are both non-zero and differ. The validity part appears
        /// when DateFinish parses as a date. With neither part the result is an empty string.
        /// </summary>
        private static string BuildAdditionalContractNote(AdditionalContractInfo info, ManagerProcedureTeamDataSet.TeamRow contract)
        {
            string note = string.Empty;
            string amountChange = string.Empty;

            decimal contractAmount = 0m;
            if (!contract.IsAmountNull())
                contractAmount = contract.Amount;

            decimal additionalAmount = 0m;
            if (!string.IsNullOrEmpty(info.Amount))
                decimal.TryParse(info.Amount, out additionalAmount);

            if (contractAmount != 0m && additionalAmount != 0m && contractAmount != additionalAmount)
                amountChange = StringTable.AmountChangedPrefix() + info.DateStart + StringTable.AmountChangedSuffix();

            string validity = string.Empty;
            DateTime finish = DateTime.MinValue;
            if (!string.IsNullOrEmpty(info.DateFinish))
                DateTime.TryParse(info.DateFinish, out finish);
            if (finish != DateTime.MinValue)
                validity = StringTable.ValidUntilPrefix() + info.DateFinish;

            if (!string.IsNullOrEmpty(amountChange) || !string.IsNullOrEmpty(validity))
            {
                note = StringTable.NoteOpening();
                if (!string.IsNullOrEmpty(amountChange))
                    note += amountChange;
                // When both parts exist they are joined by LocalText487. Otherwise validity is
                // appended, which is empty when only the amount-change part exists. For example,
                // contract 100 with additional 120 and a parsable DateFinish gives NoteOpening,
                // the change part, LocalText487, the validity part and NoteClosing.
                if (!string.IsNullOrEmpty(amountChange) && !string.IsNullOrEmpty(validity))
                    note = note + StringTable.LocalText487() + validity;
                else
                    note += validity;
                note += StringTable.NoteClosing();
            }
            return note;
        }
    }
}
