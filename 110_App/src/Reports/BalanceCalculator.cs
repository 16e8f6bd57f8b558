/*
 * Static helpers that build, filter and total creditor registry rows for a report date.
 * BuildEntries keeps the contracts that started by the report date and loads the ledger rows for
 * the submission's RecordId. It attaches each contract's dated messages to that contract, drops
 * messages whose linked CashFlow meets the fee conditions, then fills balances and sequence
 * numbers. CalculateTotalAmount runs BuildEntries without child data and sums the Amount of rows
 * that belong to the given contracts. SumItemAmounts, SumEntryAmounts and GetEntryAmount total
 * amounts with de-duplication and CashFlow checks. GetBalanceAt loads one row and fills its limit
 * and percentages through CalculateItemBalance. Database failures in CalculateTotalAmount and
 * CalculateItemBalance are rethrown as DataAccessException.
 */
using AmaCore;
using App.Data2;
using App.Data4;
using App.Reporting;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reporting;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reports
{
    internal class BalanceCalculator
    {
        /// <summary>
        /// The returned rows come from a dataset created inside this call and are changed in place.
        /// They are grouped by contract in list order, and a contract with no kept message may add
        /// one placeholder row built by TryFillLotDate.
        /// </summary>
        public static IEnumerable<CreditorRegistryDataSet.CreditorRow2> BuildEntries(Assignment SubmissionDataSet, byte MessageKind, byte MessageCode, bool withExclude, DateTime ExcludingState_ReportDate, IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> MersBelay, IEnumerable<CashFlow> CapitalFees, bool appendChildData = true, IDbTransaction Transaction = null)
        {
            // Only contracts whose StartDate2 is on or before the report date are used, both here
            // and when curContract is picked below.
            IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> MersBelayWithState = MersBelay.Where(et => et.StartDate2 <= ExcludingState_ReportDate);
            IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> ExcludedContracts = ReportBuilder.ExcludeLinks(MersBelayWithState);
            CreditorRegistryDataSet MersBelayExluded_DS = new CreditorRegistryDataSet();
            LedgerRepository.FillInTransaction(SubmissionDataSet.RecordId, MersBelayExluded_DS, Transaction);
            List<CreditorRegistryDataSet.CreditorRow2> currentSubmissionRows = new List<CreditorRegistryDataSet.CreditorRow2>();
            // With no contracts, the result is an empty list that still passes through
            // AssignSequenceNumbers.
            if (ExcludedContracts.Any())
            {
                // Worked out once per call and used only for the label text.
                bool obligorIsIP = DebtorRepository.HasDefaultDebtor(SubmissionDataSet.OwnerId, Transaction);
                foreach (CreditorRegistryDataSet.CreditorRegistryRow ExcludedContract in ExcludedContracts)
                {
                    CreditorRegistryDataSet Delivery_DS = new CreditorRegistryDataSet();
                    // A message belongs to the contract when its AltId equals the ProfileId and
                    // neither CreatedDate nor ModifiedDate is after the report date.
                    List<CreditorRegistryDataSet.CreditorRow2> MessagesForExclude = (from et in MersBelayExluded_DS.B
                                                      where et.AltId == ExcludedContract.ProfileId && et.ModifiedDate <= ExcludingState_ReportDate && et.CreatedDate <= ExcludingState_ReportDate
                                                      select et).ToList<CreditorRegistryDataSet.CreditorRow2>();
                    string mersBelayInfo = string.Empty;
                    // The label is built only when both flags are true; otherwise it stays empty
                    // and Note is left as it is.
                    if (appendChildData && withExclude)
                    {
                        {
                            mersBelayInfo = ReportBuilder.BuildLabel(ExcludedContract.ReferenceId3, obligorIsIP, !ExcludedContract.IsColumn45Null());
                        }
                    }
                    int countSubmittingMessages = 0;
                    foreach (CreditorRegistryDataSet.CreditorRow2 messageRow in MessagesForExclude)
                    {
                        CreditorRegistryDataSet.CreditorRow2 message = messageRow;
                        if (!message.IsParentIdNull())
                        {
                            CashFlow capitalFee = (from CashFlow cf in CapitalFees
                                            where cf.A() == message.ParentId2
                                            select cf).FirstOrDefault<CashFlow>();
                            // A message is skipped when its CashFlow is found and either a() is 2
                            // with b() false, or a() is 3 with c() below 0 and b() false or c()
                            // above 0 and C() false. For example, a() 3, c() -5 and b() true keeps
                            // it, and c() 0 always keeps it. A message with no matching CashFlow
                            // is kept.
                            if (capitalFee != null && (capitalFee.a() == 2 && !capitalFee.b() || capitalFee.a() == 3 && (capitalFee.c() < 0m && !capitalFee.b() || capitalFee.c() > 0m && !capitalFee.C())))
                            {
                                continue;
                            }
                        }
                        if (!message.IsColFNull())
                        {
                            // ColD is cleared when no message of this same contract has a
                            // RegistryId equal to this message's OwnerId.
                            if (!MessagesForExclude.Exists((CreditorRegistryDataSet.CreditorRow2 Item2) => Item2.RegistryId == message.OwnerId))
                            {
                                message.SetColDNull();
                            }
                        }
                        message.LinkId = ExcludedContract.ContactId;
                        if (!ExcludedContract.IsColumn08Null())
                        {
                            message.Sequence = ExcludedContract.Sequence;
                        }
                        message.Rank = ExcludedContract.Amount;
                        if (Strings.StrComp(mersBelayInfo, string.Empty, CompareMethod.Binary) != 0)
                        {
                            message.Note = mersBelayInfo;
                        }
                        // Total is computed only for a row whose ParentId equals its own
                        // RegistryId, with a new SalesReport for each such row.
                        if (appendChildData && message.ParentId == message.RegistryId)
                        {
                            SalesReport msgGenerator = new SalesReport(SubmissionDataSet);
                            message.Total = msgGenerator.GetAllocationShare(message, MessageKind, AmountQueries.MapCodeToLevel(MessageKind, MessageCode));
                        }
                        currentSubmissionRows.Add(message);
                        countSubmittingMessages++;
                    }
                    // The lot date is filled on the last kept message only.
                    if (countSubmittingMessages > 0)
                    {
                        // The list holds rows from every contract so far, but a positive count
                        // means this contract added at least one row, so the final element is one
                        // of its own.
                        CreditorRegistryDataSet.CreditorRow2 lastKept = currentSubmissionRows[currentSubmissionRows.Count - 1];
                        ReportBuilder.TryFillLotDate(ref lastKept, Delivery_DS, ExcludingState_ReportDate, ExcludedContract.ProfileId, MersBelay.ToList<CreditorRegistryDataSet.CreditorRegistryRow>());
                        currentSubmissionRows[currentSubmissionRows.Count - 1] = lastKept;
                    }
                    // Picks this contract's rows out of the shared list, so rows from earlier
                    // contracts do not enter its balances.
                    MessagesForExclude = (from CreditorRegistryDataSet.CreditorRow2 et in currentSubmissionRows
                                          where et.AltId == ExcludedContract.ProfileId
                                          select et).ToList<CreditorRegistryDataSet.CreditorRow2>();
                    IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> curContract = from CreditorRegistryDataSet.CreditorRegistryRow et in MersBelayWithState
                                                     where et.ProfileId == ExcludedContract.ProfileId
                                                     select et;
                    List<CreditorRegistryDataSet.CreditorRow2> linkedForExcludeMessages = ReportBuilder.ExcludeLinks(MessagesForExclude);
                    IOrderedEnumerable<CreditorRegistryDataSet.CreditorRow2> selectedMessages = from CreditorRegistryDataSet.CreditorRow2 et in linkedForExcludeMessages
                                                                 orderby et.CreatedDate
                                                                 select et;
                    List<CreditorRegistryDataSet.CreditorRow2> list = selectedMessages.ToList<CreditorRegistryDataSet.CreditorRow2>();
                    if(list.Count > 0)
                    {
                        foreach (CreditorRegistryDataSet.CreditorRow2 item in list)
                        {
                            // The final flag is true only for MessageKind 11 to 15 inclusive, so
                            // 12 gives true and 16 gives false.
                            item.Balance = SalesReport.CalculateRemainingAmountForAccount(MessagesForExclude, curContract, item.CreatedDate, item.ModifiedDate, item.RegistryId, MessageKind >= 11 && MessageKind <= 15);
                        }
                    }
                    // With no kept message, TryFillLotDate starts from null and may create a row.
                    // When it does, the row gets an empty RegistryId, both dates from DueDate and
                    // the contract's fields, then is added.
                    if (countSubmittingMessages <= 0)
                    {
                        CreditorRegistryDataSet.CreditorRow2 delivery = null;
                        if (ReportBuilder.TryFillLotDate(ref delivery, Delivery_DS, ExcludingState_ReportDate, ExcludedContract.ProfileId, MersBelay.ToList<CreditorRegistryDataSet.CreditorRegistryRow>()))
                        {
                            delivery.RegistryId = Guid.Empty;
                            delivery.AltId = ExcludedContract.ProfileId;
                            delivery.CreatedDate = delivery.DueDate;
                            delivery.ModifiedDate = delivery.DueDate;
                            delivery.LinkId = ExcludedContract.ContactId;
                            if (!ExcludedContract.IsColumn08Null())
                            {
                                delivery.Sequence = ExcludedContract.Sequence;
                            }
                            delivery.Rank = ExcludedContract.Amount;
                            if (Strings.StrComp(mersBelayInfo, string.Empty, CompareMethod.Binary) != 0)
                            {
                                delivery.Note = mersBelayInfo;
                            }
                            currentSubmissionRows.Add(delivery);
                        }
                    }
                }
            }
            // Numbering runs over the whole list, across all contracts.
            ReportBuilder.AssignSequenceNumbers(currentSubmissionRows);
            return currentSubmissionRows;
        }

		/// <summary>
		/// Each holding is paired with the row in the same list whose Identifier equals its
		/// ProfileId, and a holding with no such row is left out of both results. The pair counts
		/// as excluded when that row's Ordinal is null or its Created is after ReportDateTime.
		/// Include true returns the holdings that are not excluded, and Include false returns the
		/// excluded ones.
		/// </summary>
		public static IList<CreditorRegistryDataSet.CreditorRegistryRow> FilterItemsByDate(Assignment SubmissionDataSet, byte MessageKind, byte MessageCode, DateTime ReportDateTime, bool Include)
		{
			IList<CreditorRegistryDataSet.CreditorRegistryRow> EligibleContracts = ReportBuilder.LoadHoldings(SubmissionDataSet, MessageKind, MessageCode, ReportDateTime, null);
			List<CreditorRegistryDataSet.CreditorRegistryRow> result = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
			foreach (CreditorRegistryDataSet.CreditorRegistryRow EligibleContract in EligibleContracts)
			{
				CreditorRegistryDataSet.CreditorRegistryRow Existing = EligibleContracts.FirstOrDefault((CreditorRegistryDataSet.CreditorRegistryRow Item) => Item.Identifier == EligibleContract.ProfileId);
				if (Existing != null)
				{
					bool isExcluded = Existing.IsOrdinalNull() || DateTime.Compare(Existing.Created, ReportDateTime) > 0;
                    if (Include && !isExcluded || (!Include && isExcluded))
					{
						result.Add(EligibleContract);
					}
				}
			}
			return result;
		}

		public static double CalculateTotalAmount(Assignment SubmissionDataSet, byte MessageKind, byte MessageCode, DateTime ReportDateTime, IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> MersBelay, IEnumerable<CashFlow> CapitalFees)
		{
            IEnumerable<CreditorRegistryDataSet.CreditorRow2> MersBelays;
			try
			{
				Log.WarnFormat(StringTable.CaN(), MessageKind, MessageCode, ReportDateTime.ToString(StringTable.ci()), StringTable.CachedString785());
				// Exclusion labels are requested only for MessageKind 3 with MessageCode 3.
				// Passing false for appendChildData means no labels or Totals are computed, and
				// ExcludeLinks is applied again to the result.
				MersBelays = ReportBuilder.ExcludeLinks(BuildEntries(SubmissionDataSet, MessageKind, MessageCode, MessageKind == 3 && MessageCode == 3, ReportDateTime, MersBelay, CapitalFees, false, null));
				decimal exclRisk = 0;
				if (MersBelays.Any())
				{
					foreach (CreditorRegistryDataSet.CreditorRow2 MersBelayMessage in MersBelays)
					{
						// Only rows whose AltId matches a ProfileId in MersBelay add their Amount
						// to the total.
						bool isMERSBelay = MersBelay.Any((CreditorRegistryDataSet.CreditorRegistryRow et) => et.ProfileId == MersBelayMessage.AltId);
						if (isMERSBelay)
						{
							exclRisk += MersBelayMessage.Amount;
						}
					}
				}
				Log.WarnFormat(StringTable.Can(), MessageKind, MessageCode, ReportDateTime.ToString(StringTable.ci()), StringTable.CachedString785());
				return Convert.ToDouble(exclRisk);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception exception = ex;
				// Any failure, including one inside BuildEntries, is wrapped with a fixed message
				// and the original exception kept as the inner one.
				throw new DataAccessException(StringTable.aHI(), exception);
			}
		}

		/// <summary>
		/// A row with Column45 set counts only the first time its SupplierId appears unverified;
		/// repeats and verified rows give 0. A verified row does not record its SupplierId, so a
		/// later unverified row with that id still counts. For example, two unverified rows sharing
		/// a SupplierId with Fee2 10 and 20 sum to 10.
		/// </summary>
		public static decimal SumItemAmounts(IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> MERSBelays)
		{
			List<Guid> countedIds = new List<Guid>();
			return MERSBelays.Sum(delegate(CreditorRegistryDataSet.CreditorRegistryRow et)
			{
				decimal result;
				if (!et.IsColumn45Null())
				{
					if (!countedIds.Contains(et.SupplierId) && !et.IsVerified)
					{
					    countedIds.Add(et.SupplierId);
					}
					else
					{
						result = 0;
						return result;
					}
				}
				// Rank 1 rows with Column41 set use the ledger balance at the current clock time
				// instead of Fee2, so the same data can give a different sum at another time.
				if (!et.IsColumn41Null() && et.Rank == 1)
				{
					result = LedgerRepository.GetBalance(et.Identifier, DateTime.Now, et.ProfileId, true);
				}
				else
				{
					result = et.Fee2;
				}
				return result;
			});
		}

		/// <summary>
		/// Expects FillLogged to put at least one row in m.a. Only the first row is used, and its
		/// CreditLimit is returned after CalculateItemBalance has added to it.
		/// </summary>
		public static decimal GetBalanceAt(Guid MERSBelayID, DateTime ReportDate, IEnumerable<CashFlow> CapitalFees)
		{
            CreditorRegistryDataSet m = new CreditorRegistryDataSet();
            AmountQueries.FillLogged(MERSBelayID, m, null, null);
			CalculateItemBalance(m.a[0], ReportDate, CapitalFees);
			return m.a[0].CreditLimit;
		}

		public static decimal SumEntryAmounts(IEnumerable<CreditorRegistryDataSet.CreditorRow2> MessagesCurMERSBelay, IEnumerable<CashFlow> CapitalFees)
		{
            decimal result = 0m;
            foreach (CreditorRegistryDataSet.CreditorRow2 MessagesCurMERSBelay2 in MessagesCurMERSBelay)
            {
                // Decimal addition throws OverflowException on overflow whatever the checked
                // context, so a too-large total fails rather than wrapping.
                result = checked(result + GetEntryAmount(MessagesCurMERSBelay2, CapitalFees));
            }
            return result;
		}

		/// <summary>
		/// Returns 0 only when the row has a ParentId, a CashFlow matches it and that CashFlow's
		/// b() is false. Every other row gives its Amount.
		/// </summary>
		public static decimal GetEntryAmount(CreditorRegistryDataSet.CreditorRow2 MessageRow, IEnumerable<CashFlow> CapitalFees)
		{
			decimal result;
			if (!MessageRow.IsParentIdNull())
			{
				CashFlow capitalFee = CapitalFees.FirstOrDefault((CashFlow cf) => cf.A() == MessageRow.ParentId2);
				if (capitalFee != null && !capitalFee.b())
				{
					result = 0;
					return result;
				}
			}
			result = MessageRow.Amount;
			return result;
		}

		/// <summary>
		/// Changes the row in place. Sums are added onto the row's existing CreditLimit, then
		/// Balance3 is set to Fee2 minus CreditLimit and the percentages are filled. For example,
		/// Fee2 200 and CreditLimit 50 give Balance3 150, Amount2 25.00 and Balance 75.00. When
		/// Fee2 is 0 or less, Amount2 and Balance keep their old values.
		/// </summary>
		private static void CalculateItemBalance(CreditorRegistryDataSet.CreditorRegistryRow delivery, DateTime reportDate, IEnumerable<CashFlow> capitalFees)
		{
			try
			{
				HistoryStore msgAdapter = new HistoryStore(ref DbConnectionManager.Connection);
				// The secondary query is extended by a stored text fragment and bound to the
				// report date and an empty Guid before Fill runs.
				msgAdapter.DataAdapter.SelectCommand = msgAdapter.SecondaryCommand;
				msgAdapter.DataAdapter.SelectCommand.CommandText += StringTable.aHG();
				DbAdapterHelper.AddValueParameter(msgAdapter.DataAdapter.SelectCommand, StringTable.aHH(), RecordHelper.ToDbValue(reportDate));
				DbAdapterHelper.AddValueParameter(msgAdapter.DataAdapter.SelectCommand, StringTable.aFo(), RecordHelper.ToDbValue(Guid.Empty));
				CreditorRegistryDataSet MersBelayRelatedMsgs = new CreditorRegistryDataSet();
				msgAdapter.DataAdapter.Fill(MersBelayRelatedMsgs);
                // Only rows left after ExcludeLinks that belong to this row's ProfileId are
                // summed.
                IEnumerable<CreditorRegistryDataSet.CreditorRow2> MersBelayAllSubMes = from et in ReportBuilder.ExcludeLinks(MersBelayRelatedMsgs.B)
                                                        where et.AltId == delivery.ProfileId
                                                        select et;
				delivery.CreditLimit += SumEntryAmounts(MersBelayAllSubMes, capitalFees);
                if (!delivery.IsColumn45Null())
                {
                    CreditorRegistryDataSet Child_DS = new CreditorRegistryDataSet();
                    LedgerRepository.FillByDate(reportDate, Child_DS, null);
                    // When Column45 is set, the sum also takes rows for the same date that have
                    // ColF null, an Id equal to this row's SupplierId and a different profile.
                    MersBelayAllSubMes = Child_DS.B.Where(et => et.IsColFNull() && et.Id == delivery.SupplierId && et.AltId != delivery.ProfileId);
                    delivery.CreditLimit += SumEntryAmounts(MersBelayAllSubMes, capitalFees);
                }
                delivery.Balance3 = decimal.Subtract(delivery.Fee2, delivery.CreditLimit);
                if (delivery.Fee2 > 0m)
                {
                    delivery.Amount2 = Math.Round(delivery.CreditLimit / delivery.Fee2 * 100m, 2);
                    delivery.Balance = Convert.ToDouble(Math.Round(delivery.Balance3 / delivery.Fee2 * 100m, 2));
                }
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception exception = ex;
				throw new DataAccessException(StringTable.CaO(), exception);
			}
		}

		private static readonly ILog Log = LogFactory.A();
	}
}
