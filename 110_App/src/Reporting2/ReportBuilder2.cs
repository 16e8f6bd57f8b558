/*
 * Builds a five-column table of a debtor's creditor claims, grouped into titled sections by status
 * code and priority, with a summary row above each section. Build loads the debtor record and the
 * claim registry, then runs CalculateBalances to add ledger payments into each claim's amounts. It
 * then writes a header row and calls AddSection once per status/priority pair in a fixed order.
 * AddSection skips empty groups, totals the active claims, writes a summary row and then one row
 * per claim. Every cell uses the font that Build sets, so Build must run before any row method. An
 * empty registry yields the header plus one placeholder row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using App.Appointments;
using App.Elements;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using CreditorRegistryRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow;
using CreditorRow2 = CreditorRegistry.CreditorRegistryDataSet.CreditorRow2;

namespace Reporting2
{
	/// <summary>
	/// The fields below are replaced on each Build call, so a TableWriter returned earlier is not
	/// written to by a later build.
	/// </summary>
	[ComVisible(true)]
	public class ReportBuilder2
	{
		private Guid debtorId;

		/// <summary>
		/// Null until Build sets it; CreateCell and CreateHeaderCell both read it.
		/// </summary>
		private Font cellFont;

		private TableWriter table;

		/// <summary>
		/// Parallel to columnWidths: index i of both arrays describes one column, and the header
		/// and empty-row loops index columnWidths by headers.Length, so the two lengths must match.
		/// </summary>
		private readonly string[] headers;

		private readonly float[] columnWidths;

		private Guid GetDebtorId()
		{
			return debtorId;
		}

		private void SetDebtorId(Guid debtorId)
		{
			this.debtorId = debtorId;
		}

		private Font GetCellFont()
		{
			return cellFont;
		}

		private void SetCellFont(Font cellFont)
		{
			this.cellFont = cellFont;
		}

		private TableWriter GetTable()
		{
			return table;
		}

		private void SetTable(TableWriter table)
		{
			this.table = table;
		}

		public ReportBuilder2(Guid debtorId)
		{
			headers = new string[5]
			{
				StringTable.and(),
				StringTable.CeA(),
				StringTable.Cea(),
				StringTable.CeB(),
				StringTable.Ceb()
			};
			// These widths sum to 500.03, which is the width of the single summary cell that spans
			// a whole row.
			columnWidths = new float[5] { 26.65f, 141.73f, 131.53f, 100.06f, 100.06f };
			SetDebtorId(debtorId);
		}

		public TableWriter Build()
		{
			SetCellFont(new Font(StringTable.RL(), 10f));
			SetTable(new TableWriter());
			// CreateSummaryCell later copies this value into each summary cell's Rotation.
			GetTable().RowCount = 5;
			DebtorTable debtors = DebtorRepository.LoadDebtorRecord(GetDebtorId(), null);
			// Stays false when the debtor record has no rows; only the first row is checked.
			bool isDefaultDebtor = false;
			if (debtors.A.Any())
			{
				isDefaultDebtor = DebtorRepository.IsDefaultDebtor(debtors.A[0]);
			}
			CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
			AmountQueries.LoadWithDeclension(GetDebtorId(), registry, 0, 0, true, false, true, null);
			// DateTime.MaxValue as the cutoff lets payments of every date count.
			CalculateBalances(registry, GetDebtorId(), DateTime.MaxValue);
			AddHeaderRow();
			if (registry.a.Any())
			{
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 1 && row.Priority == 1, StringTable.Ry());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 2 && row.Priority == 1, StringTable.Rz());
				// For the default debtor, status 10 takes the CeC..Ced titles and status 3 moves
				// to CeE..Cef. Otherwise status 3 uses CeC..Ced and status 10 claims get no
				// section. Claims whose status/priority pair appears in no call are never listed.
				if (isDefaultDebtor)
				{
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 10 && row.Priority == 1, StringTable.CeC());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 10 && row.Priority == 2, StringTable.Cec());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 10 && row.Priority == 3, StringTable.CeD());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 10 && row.Priority == 4, StringTable.Ced());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 1, StringTable.CeE());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 2, StringTable.Cee());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 3, StringTable.CeF());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 4, StringTable.Cef());
				}
				else
				{
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 1, StringTable.CeC());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 2, StringTable.Cec());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 3, StringTable.CeD());
					AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 3 && row.Priority == 4, StringTable.Ced());
				}
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 41 && row.Priority == 1, StringTable.rj());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 42 && row.Priority == 1, StringTable.rk());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 43 && row.Priority == 1, StringTable.CeG());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 43 && row.Priority == 2, StringTable.Ceg());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 43 && row.Priority == 3, StringTable.CeH());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 43 && row.Priority == 4, StringTable.Ceh());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 44 && row.Priority == 1, StringTable.CeI());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 44 && row.Priority == 2, StringTable.Cei());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 44 && row.Priority == 3, StringTable.CeJ());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == 44 && row.Priority == 4, StringTable.Cej());
				// Captured by the four lambdas below.
				int category = 50;
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == category && row.Priority == 1, StringTable.CeK());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == category && row.Priority == 2, StringTable.Cek());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == category && row.Priority == 3, StringTable.CeL());
				AddSection(registry, (CreditorRegistryRow row) => row.StatusCode == category && row.Priority == 4, StringTable.Cel());
			}
			else
			{
				AddEmptyRow();
			}
			return GetTable();
		}

		/// <summary>
		/// Public and static; writes computed amounts back into the registry rows in place. An
		/// empty registry returns before the ledger is loaded.
		/// </summary>
		public static void CalculateBalances(CreditorRegistryDataSet registry, Guid debtorId, DateTime date)
		{
			if (!registry.a.Any())
			{
				return;
			}
			CreditorRegistryDataSet ledger = new CreditorRegistryDataSet();
			LedgerRepository.FillInTransaction(debtorId, ledger, null);
			List<CreditorRow2> payments = new List<CreditorRow2>();
			Dictionary<Guid, bool> flags = AccountRepository2.LoadFlags(debtorId);
			foreach (CreditorRow2 payment in ledger.B)
			{
				// Keeps only ledger entries whose RegistryId equals ParentId, whose Cold value is
				// set, and whose ModifiedDate is on or before the cutoff, compared by calendar
				// day.
				if (payment.RegistryId != payment.ParentId || payment.IsColdNull() || System.DateTime.Compare(payment.ModifiedDate.Date, date.Date) > 0)
				{
					continue;
				}
				// An entry with no ParentId counts as active. Otherwise its ParentId2 is looked up
				// in the loaded flags, and a missing key also counts as active.
				if (payment.IsParentIdNull())
				{
					payment.IsActive = true;
				}
				else if (flags.ContainsKey(payment.ParentId2))
				{
					payment.IsActive = flags[payment.ParentId2];
				}
				else
				{
					payment.IsActive = true;
				}
				payments.Add(payment);
			}
			try
			{
				ushort firstRank = 1;
				foreach (CreditorRegistryRow claim in registry.a)
				{
					// A payment matches a claim by AltId equal to Identifier. It also matches when
					// the claim has Column45, the entry has an Id equal to SupplierId, and the
					// entry's ColF is null.
					IEnumerable<CreditorRow2> matches = payments.Where((CreditorRow2 entry) => entry.AltId == claim.Identifier || (!claim.IsColumn45Null() && !entry.IsIdNull() && entry.Id == claim.SupplierId && entry.IsColFNull()));
					foreach (CreditorRow2 item in matches)
					{
						// CreditLimit collects every matched payment and Discount only the active
						// ones. Both are added onto the values the row already holds, so a second
						// call on the same registry adds the payments again.
						claim.CreditLimit = decimal.Add(claim.CreditLimit, item.Amount);
						if (item.IsActive)
						{
							claim.Discount = decimal.Add(claim.Discount, item.Amount);
						}
					}
					claim.Balance3 = decimal.Subtract(claim.Fee2, claim.CreditLimit);
					claim.Fee = decimal.Subtract(claim.Fee2, claim.Discount);
					// When Fee2 is zero, the divisor falls back to 1, so the percentage becomes
					// the raw amount times 100 instead of a division by zero.
					decimal divisor = ((decimal.Compare(claim.Fee2, decimal.Zero) != 0) ? claim.Fee2 : decimal.One);
					// Example: Fee2 200 and CreditLimit 50 give Amount2 25.00 and Balance 75.
					claim.Amount2 = System.Math.Round(decimal.Multiply(decimal.Divide(claim.CreditLimit, divisor), new decimal(100L)), 2);
					claim.Balance = Convert.ToDouble(decimal.Subtract(new decimal(100L), claim.Amount2));
					// A claim with Column41 set, Rank 1 and a positive Discount is forced to Tax
					// 100, whatever its ratio.
					if (!claim.IsColumn41Null() && claim.Rank == firstRank && decimal.Compare(claim.Discount, decimal.Zero) > 0)
					{
						claim.Tax = new decimal(100L);
					}
					else
					{
						claim.Tax = System.Math.Round(decimal.Multiply(decimal.Divide(claim.Discount, divisor), new decimal(100L)), 2);
					}
					claim.Total2 = decimal.Subtract(new decimal(100L), claim.Tax);
				}
			}
			catch (Exception ex)
			{
				// Only failures inside the loop are wrapped here; errors from loading the ledger
				// or flags above propagate unwrapped.
				throw new DataAccessException(StringTable.CeM(), ex);
			}
		}

		/// <summary>
		/// If the filter matches no rows, the section writes nothing: no summary and no claim rows.
		/// </summary>
		private void AddSection(CreditorRegistryDataSet registry, Func<CreditorRegistryRow, bool> filter, string text)
		{
			IEnumerable<CreditorRegistryRow> rows = registry.a.Where(filter);
			if (!rows.Any())
			{
				return;
			}
			decimal total = new decimal(0L);
			decimal paid = new decimal(0L);
			Dictionary<Guid, List<CreditorRegistryRow>> bySupplier = new Dictionary<Guid, List<CreditorRegistryRow>>();
			// Only active rows feed the totals, but inactive rows are still listed further down.
			foreach (CreditorRegistryRow item in rows.Where((CreditorRegistryRow row) => row.IsActive))
			{
				// A row without Column45 counts on its own. At Rank 1 it adds Discount to both
				// total and paid, and only when Column27 is set, so it shows as fully paid. At any
				// other rank it adds Fee2 to total and, when Column27 is set, Discount to paid. A
				// null Field14 contributes zero.
				if (item.IsColumn45Null())
				{
					if (item.Rank == 1)
					{
						if (!item.IsColumn27Null())
						{
							total = decimal.Add(total, item.IsField14Null() ? new decimal(0L) : item.Discount);
							paid = decimal.Add(paid, item.IsField14Null() ? new decimal(0L) : item.Discount);
						}
					}
					else
					{
						total = decimal.Add(total, item.Fee2);
						if (!item.IsColumn27Null())
						{
							paid = decimal.Add(paid, item.IsField14Null() ? new decimal(0L) : item.Discount);
						}
					}
				}
				else if (!bySupplier.ContainsKey(item.SupplierId))
				{
					List<CreditorRegistryRow> list = new List<CreditorRegistryRow>();
					list.Add(item);
					bySupplier.Add(item.SupplierId, list);
				}
				else
				{
					bySupplier[item.SupplierId].Add(item);
				}
			}
			IEnumerator<Guid> keyEnumerator = default(IEnumerator<Guid>);
			try
			{
				keyEnumerator = bySupplier.Keys.GetEnumerator();
				while (keyEnumerator.MoveNext())
				{
					Guid key = keyEnumerator.Current;
					// Each supplier adds the Fee2 of its first row, so two rows of 300 for one
					// supplier raise total by 300, not 600. Paid takes the Discount of the first
					// row whose Field14 is set.
					total = decimal.Add(total, bySupplier[key].First().Fee2);
					CreditorRegistryRow withDiscount = bySupplier[key].FirstOrDefault((CreditorRegistryRow row) => !row.IsField14Null());
					if (withDiscount != null)
					{
						paid = decimal.Add(paid, withDiscount.Discount);
					}
				}
			}
			finally
			{
				keyEnumerator?.Dispose();
			}
			decimal remaining = decimal.Subtract(total, paid);
			// Both percentages are zero when total is zero or negative and are not rounded here.
			// Example: total 400 and paid 100 give 25 and 75.
			decimal paidPercent = ((decimal.Compare(total, decimal.Zero) <= 0) ? new decimal(0L) : decimal.Multiply(decimal.Divide(paid, total), new decimal(100L)));
			decimal remainingPercent = ((decimal.Compare(total, decimal.Zero) <= 0) ? new decimal(0L) : decimal.Multiply(decimal.Divide(remaining, total), new decimal(100L)));
			AddSummaryRow(text, total, paid, paidPercent, remaining, remainingPercent);
			int position = 1;
			int lastAmount = 0;
			IEnumerator<CreditorRegistryRow> rowEnumerator = default(IEnumerator<CreditorRegistryRow>);
			try
			{
				// Re-applies the filter to the whole registry. Inactive rows and rows without an
				// Owner sort with key -1, so they come first; the rest follow in Count order.
				rowEnumerator = Enumerable.OrderBy(Enumerable.Where(registry.a, filter), (CreditorRegistryRow row) => (!row.IsActive || row.IsOwnerNull()) ? (-1) : row.Count).GetEnumerator();
				while (rowEnumerator.MoveNext())
				{
					CreditorRegistryRow current = rowEnumerator.Current;
					AddClaimRow(current);
					if (current.IsActive && current.Amount != lastAmount)
					{
						position = checked(position + 1);
					}
					if (current.IsActive)
					{
						lastAmount = checked((int)current.Amount);
					}
				}
			}
			finally
			{
				rowEnumerator?.Dispose();
			}
		}

		/// <summary>
		/// A summary row holds one cell that spans all five columns.
		/// </summary>
		private void AddSummaryRow(string text, decimal total, decimal paid, decimal paidPercent, decimal remaining, decimal remainingPercent)
		{
			List<TextCell> list = new List<TextCell>();
			list.Add(CreateSummaryCell(text, total, paid, paidPercent, remaining, remainingPercent));
			GetTable().Rows.Add(list);
		}

		private TextCell CreateSummaryCell(string text, decimal total, decimal paid, decimal paidPercent, decimal remaining, decimal remainingPercent)
		{
			global::System.Text.StringBuilder stringBuilder = new global::System.Text.StringBuilder();
			stringBuilder.Append(StringTable.Cem());
			stringBuilder.Append(text);
			stringBuilder.AppendFormat(StringTable.CeN(), total);
			stringBuilder.AppendFormat(StringTable.Cen(), paid, paidPercent);
			stringBuilder.AppendFormat(StringTable.CeO(), remaining, remainingPercent);
			TextCell cell = CreateCell(stringBuilder.ToString(), columnWidths.Sum(), global::System.Drawing.ContentAlignment.TopLeft);
			// Receives the table's RowCount, which Build sets to 5.
			cell.Rotation = GetTable().RowCount;
			return cell;
		}

		/// <summary>
		/// Writes five cells in header order. Each value falls back to the ao placeholder when its
		/// guard column is null, and the guard is not always the column that is printed (for
		/// example, IsKindNull guards Title2).
		/// </summary>
		private void AddClaimRow(CreditorRegistryRow claim)
		{
			List<TextCell> list = new List<TextCell>();
			if (!claim.IsOwnerNull())
			{
				// Count is converted with the Visual Basic runtime's Conversions.ToString.
				list.Add(CreateCell(global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(claim.Count), columnWidths[0], global::System.Drawing.ContentAlignment.TopLeft));
			}
			else
			{
				list.Add(CreateCell(StringTable.ao(), columnWidths[0], global::System.Drawing.ContentAlignment.TopLeft));
			}
			if (!claim.IsColumn27Null())
			{
				list.Add(CreateCell(claim.CreditorCode, columnWidths[1], global::System.Drawing.ContentAlignment.TopLeft));
			}
			else
			{
				list.Add(CreateCell(StringTable.ao(), columnWidths[1], global::System.Drawing.ContentAlignment.TopLeft));
			}
			if (!claim.IsKindNull())
			{
				list.Add(CreateCell(claim.Title2, columnWidths[2], global::System.Drawing.ContentAlignment.TopLeft));
			}
			else
			{
				list.Add(CreateCell(StringTable.ao(), columnWidths[2], global::System.Drawing.ContentAlignment.TopLeft));
			}
			if (!claim.IsStatusNull())
			{
				// Fee2 is the only right-aligned body cell, formatted with the sq format string.
				list.Add(CreateCell(claim.Fee2.ToString(StringTable.sq()), columnWidths[3], global::System.Drawing.ContentAlignment.TopRight));
			}
			else
			{
				list.Add(CreateCell(StringTable.ao(), columnWidths[3], global::System.Drawing.ContentAlignment.TopRight));
			}
			if (!claim.IsTitleNull())
			{
				// StartDate2 is formatted with the ci format string.
				list.Add(CreateCell(claim.StartDate2.ToString(StringTable.ci()), columnWidths[4], global::System.Drawing.ContentAlignment.TopLeft));
			}
			else
			{
				list.Add(CreateCell(StringTable.ao(), columnWidths[4], global::System.Drawing.ContentAlignment.TopLeft));
			}
			GetTable().Rows.Add(list);
		}

		/// <summary>
		/// Used only when the registry holds no claims: one placeholder cell per header column.
		/// </summary>
		private void AddEmptyRow()
		{
			List<TextCell> list = new List<TextCell>();
			checked
			{
				int num = headers.Length - 1;
				for (int i = 0; i <= num; i++)
				{
					list.Add(CreateCell(StringTable.ao(), columnWidths[i], System.Drawing.ContentAlignment.TopLeft));
				}
				GetTable().Rows.Add(list);
			}
		}

		/// <summary>
		/// Differs from CreateHeaderCell only in the third argument, 0 here and 1 there, and in
		/// taking the caller's alignment instead of TopCenter.
		/// </summary>
		private TextCell CreateCell(string text, float width, System.Drawing.ContentAlignment alignment)
		{
			return new TextCell(text, GetCellFont(), 0, 0, alignment, true, false, 0, width, default(global::Documents.C));
		}

		/// <summary>
		/// Build writes this before any section, so it is always the table's first row.
		/// </summary>
		private void AddHeaderRow()
		{
			List<TextCell> list = new List<TextCell>();
			checked
			{
				int num = headers.Length - 1;
				for (int i = 0; i <= num; i++)
				{
					list.Add(CreateHeaderCell(headers[i], columnWidths[i]));
				}
				GetTable().Rows.Add(list);
			}
		}

		private TextCell CreateHeaderCell(string text, float width)
		{
			return new TextCell(text, GetCellFont(), 1, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, width, default(global::Documents.C));
		}
	}
}
