/*
 * Builds a creditor statement: active creditor registry rows for one procedure are selected,
 * reduced by account posting state, merged into grouped or single entries with claimed and paid
 * amounts, and then split into one report section per status plus a final totals section. Build
 * drives the flow, with SelectEntries, FilterByAccounts and either GroupDuplicates or
 * AddClosedEntries filling a shared entries list and two running totals passed by ref.
 * BuildSection then reads that list once per status. Renumber rewrites each row's Count before it
 * is read. Amounts are read from ledger data loaded per row.
 */
using AmaCore;
using App.Data4;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reporting;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

namespace Reports2
{
	public class StatementBuilder2
	{
		/// <summary>
		/// Claimed and paid totals are summed in full units and divided only when formatted. For
		/// example, 12500 claimed and 4000 paid in thousands mode give 12.5, 4 and a remainder of
		/// 8.5, in the format from StringTable. Sections come out in the order Pending, Running,
		/// Completed, Failed, then Cancelled unless ownership is joint, and then the totals
		/// section.
		/// </summary>
		public static ScheduleSet Build(ManagerProcedureDataSet.ManagerProcedureRow procedure, bool inThousands, DateTime reportDate)
		{
			Guid ownershipId = procedure.OwnershipTypeId;
			bool isJoint = RecordHelper.IsJointOwnershipInDb(ownershipId);
			decimal totalClaims = new decimal(0);
			decimal totalPaid = new decimal(0);
			int divider = 1;
			string amountFormat = StringTable.AmountFormat();
			if (inThousands)
			{
				divider = 1000;
				amountFormat = StringTable.AmountFormatThousands();
			}
			CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
			AmountQueries.FillByCode(procedure.IdentifierValue4, registry, 0, true, true);
			List<CreditorRegistryDataSet.CreditorRegistryRow> entries = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
			// Grouped summary rows go straight into entries, while the returned list holds the
			// rows still to be added by one of the two branches below.
			List<CreditorRegistryDataSet.CreditorRegistryRow> pending = SelectEntries(registry, procedure, ownershipId, ref entries, ref totalClaims, ref totalPaid, reportDate);
			FilterByAccounts(ref pending, procedure);
			// The side-panel setting chooses between merging rows that share status, title and
			// rights text, and adding each qualifying row on its own.
			if (AppConfig.Current().ShowSidePanel)
			{
				GroupDuplicates(pending, procedure, ownershipId, ref entries, ref totalClaims, ref totalPaid);
			}
			else
			{
				AddClosedEntries(pending, ref entries, ref totalClaims, ref totalPaid);
			}
			List<ReportSection> list = new List<ReportSection>();
			list.Add(BuildSection(StatusCode.Pending, entries, procedure, ownershipId, inThousands, reportDate));
			list.Add(BuildSection(StatusCode.Running, entries, procedure, ownershipId, inThousands, reportDate));
			list.Add(BuildSection(StatusCode.Completed, entries, procedure, ownershipId, inThousands, reportDate));
			list.Add(BuildSection(StatusCode.Failed, entries, procedure, ownershipId, inThousands, reportDate));
			if (!isJoint)
			{
				list.Add(BuildSection(StatusCode.Cancelled, entries, procedure, ownershipId, inThousands, reportDate));
			}
			// Unlike the per-section remainders, this grand remainder is not clamped at zero.
			string totalText = string.Format(amountFormat, totalClaims / (decimal)divider);
			string text = string.Format(amountFormat, totalPaid / (decimal)divider);
			decimal num = (totalClaims - totalPaid) / (decimal)divider;
			// Kind 0 marks the totals section, which carries only the three amounts and no items.
			ReportSection item = new ReportSection();
			item.SetKind(0);
			item.SetPaid(text);
			item.SetTotal(totalText);
			item.SetRemainder(string.Format(amountFormat, num));
			list.Add(item);
			ScheduleSet s = new ScheduleSet();
			s.SetSections(list.ToArray());
			return s;
		}

		/// <summary>
		/// When confirm dialogs are on, active status-11 rows with a reference are grouped by
		/// ContactId under each of three title patterns, case-insensitively. Each group is
		/// collapsed into one summary entry. The returned rows are status-11 rows matching none of
		/// the patterns, or any status above 11, that have a reference and end on or before
		/// reportDate. Otherwise every row with a reference ending by reportDate is returned, and
		/// entries and the totals are untouched.
		/// </summary>
		private static List<CreditorRegistryDataSet.CreditorRegistryRow> SelectEntries(CreditorRegistryDataSet registry, ManagerProcedureDataSet.ManagerProcedureRow procedure, Guid ownershipId, ref List<CreditorRegistryDataSet.CreditorRegistryRow> entries, ref decimal totalClaims, ref decimal totalPaid, DateTime reportDate)
		{
			if (AppConfig.Current().ShowConfirmDialogs)
			{
				string firstPattern = StringTable.FirstGroupPattern();
				string secondPattern = StringTable.SecondGroupPattern();
				string thirdPattern = StringTable.ThirdGroupPattern();
				// DataTable.Copy gives separate rows, so rewriting Title2 and Fee2 on a group's
				// last row does not change the originals that the final filter on
				// registry.Creditors tests.
				CreditorRegistryDataSet.CreditorTable table = (CreditorRegistryDataSet.CreditorTable)registry.Creditors.Copy();
				int num = 0;
				var source = (from row in table.Where((CreditorRegistryDataSet.CreditorRegistryRow candidate) => candidate.IsActive && !candidate.IsReferenceNull() && candidate.StatusCode == 11 && Regex.IsMatch(candidate.Title2, firstPattern, RegexOptions.IgnoreCase))
					group row by row.ContactId).ToList();
				foreach (IList<CreditorRegistryDataSet.CreditorRegistryRow> item in source)
				{
					// num restarts at zero for each of the three loops, so the period suffix goes
					// only to the last group of each loop.
					AddGroupedEntry(procedure, item, ref totalClaims, ref totalPaid, entries, StringTable.FirstGroupTitle(), source.Count == num + 1 && (RecordHelper.IsGuidOfType(ownershipId, RecordHelper.OwnershipType2.Individual) || RecordHelper.IsGuidOfType(ownershipId, RecordHelper.OwnershipType2.Common)), reportDate);
					num++;
				}
				num = 0;
				var source2 = (from row in table.Where((CreditorRegistryDataSet.CreditorRegistryRow candidate) => candidate.IsActive && !candidate.IsReferenceNull() && candidate.StatusCode == 11 && Regex.IsMatch(candidate.Title2, secondPattern, RegexOptions.IgnoreCase))
					group row by row.ContactId).ToList();
				foreach (IList<CreditorRegistryDataSet.CreditorRegistryRow> item2 in source2)
				{
					AddGroupedEntry(procedure, item2, ref totalClaims, ref totalPaid, entries, StringTable.SecondGroupTitle(), source2.Count == num + 1, reportDate);
					num++;
				}
				num = 0;
				var source3 = (from row in table.Where((CreditorRegistryDataSet.CreditorRegistryRow candidate) => candidate.IsActive && !candidate.IsReferenceNull() && candidate.StatusCode == 11 && Regex.IsMatch(candidate.Title2, thirdPattern, RegexOptions.IgnoreCase))
					group row by row.ContactId).ToList();
				foreach (IList<CreditorRegistryDataSet.CreditorRegistryRow> item3 in source3)
				{
					AddGroupedEntry(procedure, item3, ref totalClaims, ref totalPaid, entries, StringTable.ThirdGroupTitle(), source3.Count == num + 1, reportDate);
					num++;
				}
				// The same three patterns are tested again here, so rows already summarised above
				// are left out of the returned list.
				return registry.Creditors.Where(delegate(CreditorRegistryDataSet.CreditorRegistryRow row)
				{
					if ((row.StatusCode == 11 && !Regex.IsMatch(row.Title2, firstPattern, RegexOptions.IgnoreCase) && !Regex.IsMatch(row.Title2, secondPattern, RegexOptions.IgnoreCase) && !Regex.IsMatch(row.Title2, thirdPattern, RegexOptions.IgnoreCase)) || row.StatusCode > 11)
					{
						if (!row.IsReferenceNull())
						{
							return row.EndDate <= reportDate;
						}
					}
					return false;
				}).ToList();
			}
			return registry.Creditors.Where((CreditorRegistryDataSet.CreditorRegistryRow row) => !row.IsReferenceNull() && row.EndDate <= reportDate).ToList();
		}

		/// <summary>
		/// Rows without an account link (Column53 null) are always kept. A linked row is kept when
		/// no transaction has an Id equal to its OwnerId, or when that transaction is posted. If
		/// the account has no transactions at all, rows is left as it was.
		/// </summary>
		private static void FilterByAccounts(ref List<CreditorRegistryDataSet.CreditorRegistryRow> rows, ManagerProcedureDataSet.ManagerProcedureRow procedure)
		{
			AccountDataSet accounts = AccountRepository2.LoadByIdentifier(procedure.IdentifierValue4);
			List<CreditorRegistryDataSet.CreditorRegistryRow> list = rows.Where((CreditorRegistryDataSet.CreditorRegistryRow row) => row.IsColumn53Null()).ToList();
			if (accounts.Transactions.Count == 0)
			{
				return;
			}
			List<AccountDataSet.TransactionRow> list2 = accounts.Transactions.ToList();
			foreach (CreditorRegistryDataSet.CreditorRegistryRow i in rows.Where((CreditorRegistryDataSet.CreditorRegistryRow row) => !row.IsColumn53Null()))
			{
				AccountDataSet.TransactionRow transaction = list2.Find((AccountDataSet.TransactionRow candidate) => candidate.TransactionId == i.OwnerId);
				if (transaction == null || transaction.IsPosted)
				{
					list.Add(i);
				}
			}
			rows = list;
		}

		/// <summary>
		/// Merges one contact's rows into the last row by EndDate, considering only rows ended by
		/// now. Fee2 becomes the group's summed claim and CreditLimit becomes its summed ledger
		/// amounts as of reportDate. For example, rows with Fee2 100 and 250 give a last row with
		/// Fee2 350. The last row is then added to entries and both totals.
		/// </summary>
		private static void AddGroupedEntry(ManagerProcedureDataSet.ManagerProcedureRow procedure, IList<CreditorRegistryDataSet.CreditorRegistryRow> items, ref decimal totalClaims, ref decimal totalPaid, IList<CreditorRegistryDataSet.CreditorRegistryRow> entries, string title, bool appendPeriod, DateTime reportDate)
		{
			items = items.Where((CreditorRegistryDataSet.CreditorRegistryRow row) => row.EndDate <= DateTime.Now).OrderBy((CreditorRegistryDataSet.CreditorRegistryRow row) => row.EndDate).ToList();
			if (items.Count > 0)
			{
				decimal num = default(decimal);
				foreach (CreditorRegistryDataSet.CreditorRegistryRow item in items)
				{
					CreditorRegistryDataSet ledger = new CreditorRegistryDataSet();
					LedgerRepository.FillByGuidAndDate(item.Identifier, reportDate, ledger, null);
					num = ledger.LedgerEntries.Aggregate(num, (decimal sum, CreditorRegistryDataSet.CreditorRow2 line) => sum + line.Amount);
				}
				CreditorRegistryDataSet.CreditorRegistryRow last = items[items.Count - 1];
				// Sum runs over all items before the assignment, so the last row's own old Fee2 is
				// counted once.
				last.Fee2 = items.Sum((CreditorRegistryDataSet.CreditorRegistryRow row) => row.Fee2);
				// The period runs from the procedure's DateValue14, or DateValue3 when Column37 is
				// null, to the end of last month, capped at DateValue8 or DateValue2.
				DateTime dateTime = ((!procedure.IsColumn37Null()) ? procedure.DateValue14 : procedure.DateValue3);
				last.Title2 = title;
				string address = items[0].Address;
				if (appendPeriod)
				{
					DateTime dateTime2 = ((!procedure.IsColumn15Null()) ? procedure.DateValue8 : procedure.DateValue2);
					DateTime dateTime3 = GetPreviousMonthEnd();
					if (dateTime3 > dateTime2)
					{
						dateTime3 = dateTime2;
					}
					CreditorRegistryDataSet.CreditorRegistryRow target = last;
					target.Title2 = target.Title2 + StringTable.PeriodFromText() + dateTime.ToShortDateString() + StringTable.PeriodToText() + dateTime3.ToShortDateString();
				}
				// A shared address is kept; if the addresses differ, it is blanked.
				if (items.All((CreditorRegistryDataSet.CreditorRegistryRow row) => row.Address == address))
				{
					last.Address = address;
				}
				else
				{
					last.Address = string.Empty;
				}
				last.CreditLimit = num;
				totalClaims += last.Fee2;
				totalPaid += num;
				entries.Add(last);
			}
		}

		/// <summary>
		/// Each row in turn selects still-unmerged active rows with the same status, title and
		/// rights text, grouped by ContactId. Each group is merged through AddSummedEntry. Matched
		/// rows are then dropped from remaining, so later rows already merged find no candidates
		/// and add nothing.
		/// </summary>
		private static void GroupDuplicates(List<CreditorRegistryDataSet.CreditorRegistryRow> rows, ManagerProcedureDataSet.ManagerProcedureRow procedure, Guid ownershipId, ref List<CreditorRegistryDataSet.CreditorRegistryRow> entries, ref decimal totalClaims, ref decimal totalPaid)
		{
			List<CreditorRegistryDataSet.CreditorRegistryRow> remaining = rows;
			int num = 0;
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item in rows)
			{
				string rightsText = GetRightsText(procedure, item, ownershipId);
				var source = (from row in remaining.Where((CreditorRegistryDataSet.CreditorRegistryRow candidate) => candidate.IsActive && !candidate.IsReferenceNull() && candidate.StatusCode == item.StatusCode && candidate.Title2 == item.Title2 && GetRightsText(procedure, candidate, ownershipId) == rightsText)
					group row by row.ContactId).ToList();
				foreach (IList<CreditorRegistryDataSet.CreditorRegistryRow> item2 in source)
				{
					string address = item2.First().Address;
					if (item2.All((CreditorRegistryDataSet.CreditorRegistryRow entry) => entry.Address == address))
					{
						// Address becomes the shared value or, when it differs within the group,
						// the text from StringTable.VariousText.
						AddSummedEntry(item2, ref totalClaims, ref totalPaid, entries, item.Title2, source.Count == num, address);
					}
					else
					{
						AddSummedEntry(item2, ref totalClaims, ref totalPaid, entries, item.Title2, source.Count == num, StringTable.VariousText());
					}
					num++;
					foreach (CreditorRegistryDataSet.CreditorRegistryRow matched in item2)
					{
						// Building a new list each time leaves rows, which the outer loop
						// enumerates, unchanged.
						remaining = remaining.Where((CreditorRegistryDataSet.CreditorRegistryRow candidate) => !candidate.Equals(matched)).ToList();
					}
				}
			}
		}

		/// <summary>
		/// Adds each active row with status up to 15 as its own entry. Paid is the sum of ledger
		/// lines as of now that have no parent or are active.
		/// </summary>
		private static void AddClosedEntries(List<CreditorRegistryDataSet.CreditorRegistryRow> rows, ref List<CreditorRegistryDataSet.CreditorRegistryRow> entries, ref decimal totalClaims, ref decimal totalPaid)
		{
			foreach (CreditorRegistryDataSet.CreditorRegistryRow row in rows)
			{
				if (row.IsActive && row.StatusCode <= 15)
				{
					totalClaims += row.Fee2;
					CreditorRegistryDataSet ledger = new CreditorRegistryDataSet();
					LedgerRepository.FillByGuidAndDate(row.Identifier, DateTime.Now, ledger, null);
					LedgerRepository.RefreshMarks(ledger);
					decimal num = default(decimal);
					num = ledger.LedgerEntries.Aggregate(num, (decimal sum, CreditorRegistryDataSet.CreditorRow2 line) => (line.IsParentIdNull() || line.IsActive) ? (sum + line.Amount) : sum);
					totalPaid += num;
					row.CreditLimit = num;
					entries.Add(row);
				}
			}
		}

		/// <summary>
		/// Lists rows of one status that are active and ended by reportDate, in the order set by
		/// Renumber. Rows whose linked first transaction has a posted date but is not posted are
		/// skipped and get no sequence number. Each line shows claim, paid and a remainder clamped
		/// at zero. For example, Fee2 500 with CreditLimit 650 shows 0. The section totals are
		/// clamped the same way.
		/// </summary>
		private static ReportSection BuildSection(StatusCode status, List<CreditorRegistryDataSet.CreditorRegistryRow> rows, ManagerProcedureDataSet.ManagerProcedureRow procedure, Guid ownershipId, bool inThousands, DateTime reportDate)
		{
			int num = 1;
			string text = StringTable.AmountFormat();
			if (inThousands)
			{
				num = 1000;
				text = StringTable.AmountFormatThousands();
			}
			decimal num2 = default(decimal);
			decimal num3 = default(decimal);
			// Renumber must run first because the query below orders by Count.
			Renumber(ref rows, status);
			int num4 = 0;
			List<AddressForm> list = new List<AddressForm>();
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item in from row in rows
				where row.IsActive && row.StatusCode == (byte)status && row.EndDate <= reportDate
				orderby row.Count
				select row)
			{
				if (!item.IsColumn53Null())
				{
					AccountDataSet accounts = AccountRepository2.LoadByGuid(item.OwnerId, null);
					if (accounts.Transactions.Count > 0)
					{
						AccountDataSet.TransactionRow transaction = accounts.Transactions[0];
						if (!transaction.IsPostedDateNull() && !transaction.IsPosted)
						{
							continue;
						}
					}
				}
				num4++;
				string creditorName = item.CreditorCode;
				// For contacts outside the Person2 group, the short address is appended to the
				// creditor code when one exists.
				if (AddressRepository.LoadByKey(item.ContactId, null, null).Contacts[0].GroupId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
				{
					string text2 = AddressRepository.GetShortAddress(item.ContactId);
					if (!string.IsNullOrEmpty(text2))
					{
						creditorName = creditorName + StringTable.LocalText487() + text2;
					}
				}
				string rightsText = string.Empty;
				// Unspecified ownership leaves the rights column empty.
				if (!RecordHelper.IsGuidOfType(ownershipId, RecordHelper.OwnershipType2.Unspecified))
				{
					rightsText = GetRightsText(procedure, item, ownershipId);
				}
				string title = item.Title2;
				string address = item.Address;
				num2 += item.Fee2;
				num3 += item.CreditLimit;
				decimal remainder = ((item.Fee2 - item.CreditLimit > decimal.Zero) ? (item.Fee2 - item.CreditLimit) : decimal.Zero);
				AddressForm line = new AddressForm();
				line.Line1(num4 + StringTable.NumberSuffix());
				line.Line2(creditorName);
				line.Email(rightsText);
				line.City(item.IsLevelNull() ? string.Empty : address);
				line.Region(item.IsKindNull() ? string.Empty : title);
				line.PostalCode(string.Format(text, item.Fee2 / (decimal)num));
				line.Country(string.Format(text, item.CreditLimit / (decimal)num));
				line.Phone(string.Format(text, remainder / (decimal)num));
				list.Add(line);
			}
			decimal num5 = ((num2 - num3 > decimal.Zero) ? (num2 - num3) : decimal.Zero);
			ReportSection result = new ReportSection();
			result.SetItems(list);
			result.SetTotal(string.Format(text, num2 / (decimal)num));
			result.SetPaid(string.Format(text, num3 / (decimal)num));
			result.SetRemainder(string.Format(text, num5 / (decimal)num));
			result.SetKind((byte)status);
			return result;
		}

		/// <summary>
		/// Uses DateValue13 as the start date, or DateValue1 when Column36 is null. Rows with a
		/// reference that ended before that start get the rights label. All others, including rows
		/// without a reference, get the ownership label.
		/// </summary>
		private static string GetRightsText(ManagerProcedureDataSet.ManagerProcedureRow procedure, CreditorRegistryDataSet.CreditorRegistryRow row, Guid ownershipId)
		{
			DateTime startDate = ((!procedure.IsColumn36Null()) ? procedure.DateValue13 : procedure.DateValue1);
			if (!row.IsReferenceNull() && startDate > row.EndDate)
			{
				return RecordHelper.GetRightsLabel(ownershipId);
			}
			return RecordHelper.GetOwnershipLabel(ownershipId);
		}

		/// <summary>
		/// Numbers the rows of one status by setting Count. Rows with a reference come first, by
		/// EndDate, starting at 1. Rows without one follow, keeping their previous Count order, so
		/// three dated rows and two undated ones get 1 to 3 and then 4 and 5.
		/// </summary>
		private static void Renumber(ref List<CreditorRegistryDataSet.CreditorRegistryRow> rows, StatusCode status)
		{
			int number = 1;
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item in from row in rows
				where row.StatusCode == (byte)status && !row.IsReferenceNull()
				orderby row.EndDate
				select row)
			{
				item.Count = number;
				number++;
			}
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item2 in from row in rows
				where row.StatusCode == (byte)status && row.IsReferenceNull()
				orderby row.Count
				select row)
			{
				item2.Count = number;
				number++;
			}
		}

		/// <summary>
		/// Works like AddGroupedEntry but sums ledger lines as of now, counting only lines without
		/// a parent or active ones. The caller chooses the address, and no period is appended.
		/// </summary>
		private static void AddSummedEntry(IList<CreditorRegistryDataSet.CreditorRegistryRow> items, ref decimal totalClaims, ref decimal totalPaid, IList<CreditorRegistryDataSet.CreditorRegistryRow> entries, string title, bool isLast, string address = "")
		{
			items = items.Where((CreditorRegistryDataSet.CreditorRegistryRow row) => row.EndDate <= DateTime.Now).OrderBy((CreditorRegistryDataSet.CreditorRegistryRow row) => row.EndDate).ToList();
			if (items.Count <= 0)
			{
				return;
			}
			decimal num = new decimal(0);
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item in items)
			{
				CreditorRegistryDataSet ledger = new CreditorRegistryDataSet();
				LedgerRepository.FillByGuidAndDate(item.Identifier, DateTime.Now, ledger, null);
				LedgerRepository.RefreshMarks(ledger);
				num = ledger.LedgerEntries.Aggregate(num, (decimal sum, CreditorRegistryDataSet.CreditorRow2 line) => (line.IsParentIdNull() || line.IsActive) ? (sum + line.Amount) : sum);
			}
			CreditorRegistryDataSet.CreditorRegistryRow last = items[items.Count - 1];
			last.Fee2 = items.Sum((CreditorRegistryDataSet.CreditorRegistryRow row) => row.Fee2);
			last.Title2 = title;
			last.Address = address;
			bool flag = false;
			// A last row whose linked first transaction has a posted date but is not posted gets
			// CreditLimit 0 and adds nothing to the totals. It is still appended, and BuildSection
			// later skips it on the same test.
			if (!last.IsColumn53Null())
			{
				AccountDataSet accounts = AccountRepository2.LoadByGuid(last.OwnerId, null);
				if (accounts.Transactions.Count > 0)
				{
					AccountDataSet.TransactionRow transaction = accounts.Transactions[0];
					if (!transaction.IsPostedDateNull() && !transaction.IsPosted)
					{
						last.CreditLimit = decimal.Zero;
						totalClaims += decimal.Zero;
						totalPaid += decimal.Zero;
						flag = true;
					}
				}
			}
			if (!flag)
			{
				last.CreditLimit = num;
				totalClaims += last.Fee2;
				totalPaid += num;
			}
			entries.Add(last);
		}

		/// <summary>
		/// Returns midnight on the last day of the previous month, found with DaysInMonth. A call
		/// made in March gives the last day of February, which is the 28th or the 29th.
		/// </summary>
		private static DateTime GetPreviousMonthEnd()
		{
			DateTime now = DateTime.Now;
			DateTime dateTime = now.AddMonths(-1);
			return new DateTime(dateTime.Year, dateTime.Month, DateTime.DaysInMonth(dateTime.Year, dateTime.Month));
		}
	}
}
