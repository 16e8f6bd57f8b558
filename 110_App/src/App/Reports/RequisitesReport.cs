/*
 * Builds a worksheet of counterparty requisites with their payments for a date range and exposes
 * it through IWorksheetExporter. The constructor fixes the column layout from the checkbox states.
 * BuildSections then groups the read-model items by TenantId into ReportGroup sections and
 * accumulates two totals. WriteSheetContent writes one block of rows per group, then the totals
 * row and the final formatting. The sections and both totals are instance state filled by
 * BuildSections, so BuildSections (or SetSections) must run before WriteSheetContent. Column
 * titles and widths live in static fields that each constructor call rewrites.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using App.Data5;
using App.Resources;
using CreditorRegistry;
using DataAccess;

using Excel = Microsoft.Office.Interop.Excel;

namespace App.Reports
{
	public class RequisitesReport : IWorksheetExporter
	{
		#region CONSTRUCTORS

		public RequisitesReport(Guid ownerId, DateTime startDate, DateTime endDate, IEnumerable<ReadModel> items, GARTARO.Domain.CheckBoxStates checkBoxStates)
		{
			_ownerId = ownerId;
			_startDate = startDate;
			_endDate = endDate;
			_items = items;
			_checkBoxStates = checkBoxStates;

			// InitColumns reads _checkBoxStates, so it has to run after that field is assigned
			// above.
			InitColumns();
		}

		#endregion CONSTRUCTORS

		#region FIELDS

		/// <summary>
		/// These arrays are static, so they are shared by every instance and rewritten by each
		/// constructor; the layout matches the most recently constructed report.
		/// </summary>
		private static string[] _columnHeaders;
		private static double[] _columnWidths;

		private readonly Guid _ownerId;
		private readonly IEnumerable<ReadModel> _items;
		/// <summary>
		/// Next sheet row to write. WriteSheetContent advances it past each payment, and
		/// WriteTotalsRow writes at the value it leaves.
		/// </summary>
		private int _currentRow;
		/// <summary>
		/// _amountTotal adds each group's Amount once per TenantId, while _paymentTotal adds the
		/// Total of every item.
		/// </summary>
		private decimal _amountTotal;
		private decimal _paymentTotal;

		private DateTime _startDate;
		private DateTime _endDate;
		private string _filePath;
		private IEnumerable<IRowData> _sections;
		private GARTARO.Domain.CheckBoxStates _checkBoxStates;
		private string _fileName = string.Empty;

		#endregion FIELDS

		#region REPORT INFO

		/// <summary>
		/// Built from the date range and the current time on the first call, then cached, so later
		/// calls return the same name.
		/// </summary>
		public string GetFileName()
		{
			if (string.IsNullOrEmpty(_fileName))
			{
				_fileName = FormatFileName();
			}
			return _fileName;
		}

		/// <summary>
		///     Имя файла.
		/// </summary>
		public string GetFilePath()
		{
			if (!string.IsNullOrEmpty(_filePath))
			{
				return _filePath;
			}
			// Cached after the first call: the account folder for _ownerId combined with a fixed
			// file name from the string table.
			return _filePath = Path.Combine(DocumentPaths.GetFirstAccountPath(_ownerId), StringTable.avD());
		}

		/// <summary>
		///     Заголовки колонок.
		/// </summary>
		public string[] GetColumnTitles() => _columnHeaders;

		public double[] GetColumnWidths() => _columnWidths;

		/// <summary>
		/// Null until BuildSections or SetSections runs. The sequence from BuildSections is a
		/// deferred LINQ query, so each enumeration sorts the groups again.
		/// </summary>
		public IEnumerable<IRowData> GetSections()
		{
			return _sections;
		}

		public void SetSections(IEnumerable<IRowData> sections)
		{
			_sections = sections;
		}

		#endregion REPORT INFO

		#region IWorksheetExporter

		string IWorksheetExporter.GetExportName() => GetFileName();

		string IWorksheetExporter.GetExportPath() => GetFilePath();

		string[] IWorksheetExporter.GetExportRows() => GetColumnTitles();

		double[] IWorksheetExporter.GetExportColumns() => GetColumnWidths();

		IEnumerable<IRowData> IWorksheetExporter.GetExportSheets() => GetSections();

		void IWorksheetExporter.SetExportSheets(IEnumerable<IRowData> sections) => SetSections(sections);

		/// <summary>
		/// ExportWorksheets fills the sections and ExportWithCallback writes them; ExportSheet
		/// writes only the totals row at the current row.
		/// </summary>
		void IWorksheetExporter.ExportWorksheets() => BuildSections();

		bool IWorksheetExporter.ExportWithCallback(Action<string, int> progress, Excel.Worksheet sheet) => WriteSheetContent(progress, sheet);

		bool IWorksheetExporter.ExportRange(Excel.Range r, object selection) => CanFormatCell(r, selection);

		void IWorksheetExporter.ExportSheet(Excel.Worksheet sheet) => WriteTotalsRow(sheet);

		#endregion IWorksheetExporter

		#region DIALOGS

		/// <summary>
		/// Returns false for any range and selection.
		/// </summary>
		public bool CanFormatCell(Excel.Range r, object selection)
		{
			return false;
		}
		/// <summary>
		/// Headers and widths are built in the same order under the same checks, so index i of both
		/// arrays describes one column. The two leading and three trailing columns are fixed,
		/// giving 5 columns with no box checked and 8 with all three. WriteSheetContent and
		/// WriteTotalsRow rely on amount, payment date and payment amount always being the last
		/// three.
		/// </summary>
		private void InitColumns()
		{
			List<string> headers = new List<string>
					 {
						  StringTable.dDN(), StringTable.CeA()
					 };

			if (_checkBoxStates.isInnChecked)
			{
				headers.Add(StringTable.Bwl());
			}

			if (_checkBoxStates.isOgrnChecked)
			{
				headers.Add(StringTable.cEq());
			}

			if (_checkBoxStates.isBankDetailsChecked)
			{
				headers.Add(StringTable.Mw());
			}

			headers.Add(StringTable.EHr());
			headers.Add(StringTable.Bcq());
			headers.Add(StringTable.CTk());

			_columnHeaders = headers.ToArray();

			List<double> widths = new List<double>()
						  {
							  36,
							  58
						  };
			if (_checkBoxStates.isInnChecked)
			{
				widths.Add(16);
			}

			if (_checkBoxStates.isOgrnChecked)
			{
				widths.Add(22);
			}

			if (_checkBoxStates.isBankDetailsChecked)
			{
				widths.Add(65);
			}

			widths.Add(22);
			widths.Add(16);
			widths.Add(22);

			_columnWidths = widths.ToArray();
		}

		private string FormatFileName()
		{
			return string.Format(StringTable.EHS(), _startDate.ToShortDateString(), _endDate.ToShortDateString(),
					  DateTime.Now.ToString(StringTable.EHs()));
		}

		/// <summary>
		/// The first item of a tenant creates its group and supplies the caption, counterparty
		/// fields and Amount, and every item, that first one included, adds one payment. Example:
		/// two items of one tenant with Amount 500 and Totals 200 and 300 give one group with two
		/// payments, add 500 to _amountTotal and add 500 to _paymentTotal.
		/// </summary>
		public void BuildSections()
		{
			var groups = new Dictionary<Guid, ReportGroup>();
			// The same dictionary is passed to every FindCounterparty call in this loop.
			var contacts = new Dictionary<Guid, BankContactCollection.ContactRow>();

			foreach (ReadModel item in _items)
			{
				ReportGroup group = null;

				if (groups.ContainsKey(item.TenantId))
				{
					group = groups[item.TenantId];
				}
				else
				{
					BankContactCollection.ContactRow contact = ContractReport.FindCounterparty(contacts, item.Id);

					// An empty Name or Description becomes the string-table placeholder; the
					// item's Name feeds Inn and its Description feeds Ogrn.
					group = new ReportGroup
					{
						Name = ReportGroup.GetCaption(item.Status, 0, false),
						Reference = ContractReport.GetCounterpartyName(contact),
						Inn = string.IsNullOrEmpty(item.Name) ? StringTable.diu() : item.Name,
						Ogrn = string.IsNullOrEmpty(item.Description) ? StringTable.diu() : item.Description,
						BankDetails = ContractReport.GetBankDetails(contact),
						Amount = item.Amount
					};

					groups.Add(item.TenantId, group);
					// Added only when a group is created, so a tenant's Amount counts once however
					// many items it has.
					_amountTotal += item.Amount;
				}

				var payments = group.Payments;
				PaymentEntry payment = new PaymentEntry();
				payment.Date = item.CreatedAt;
				payment.Amount = item.Total;
				payments.Add(payment);

				_paymentTotal += item.Total;
			}

			SetSections(groups.Select(pair => pair.Value).OrderBy(section => section.Name));
		}

		/// <summary>
		/// Row 1 holds the titles and data starts at row 2. Each group takes as many rows as it has
		/// payments. The per-group columns are merged vertically over those rows, and the last two
		/// columns hold one payment date and amount per row.
		/// </summary>
		public bool WriteSheetContent(Action<string, int> progress, Excel.Worksheet sheet)
		{
			((Excel._Worksheet)sheet).Range[sheet.Cells[1, 1], sheet.Cells[1, 6]].Font.Bold = true;

			int counter = 2;
			// step divides 50 progress units over the groups plus one; with 4 groups it is 10.
			// counter starts at 2 and grows by one per group, and both go to
			// ExcelExporter.ComputeProgress.
			double step = ((double)50 / (GetSections().Count() + 1));

			_currentRow = counter;
			foreach (ReportGroup item in GetSections().Cast<ReportGroup>())
			{
				int count = item.Payments.Count();
				int col = 1;
				// Groups built by BuildSections hold at least one payment, so this range spans at
				// least one row; with three payments starting at row 2 it covers rows 2 to 4.
				Excel.Range r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow + count - 1, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;
				r.Value = item.Name;
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow + count - 1, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = item.Reference;
				col++;

				if (_checkBoxStates.isInnChecked)
				{
					r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow + count - 1, col]];
					r.Merge();
					r.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
					r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
					r.NumberFormat = StringTable.MX();
					string inn = item.Inn;
					r.Value = inn;
					col++;
				}

				if (_checkBoxStates.isOgrnChecked)
				{
					r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow + count - 1, col]];
					r.Merge();
					r.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
					r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
					r.NumberFormat = StringTable.MX();
					string ogrn = item.Ogrn;
					r.Value = ogrn;
					col++;
				}

				if (_checkBoxStates.isBankDetailsChecked)
				{
					r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow + count - 1, col]];
					r.Merge();
					r.VerticalAlignment = Excel.XlVAlign.xlVAlignTop;
					r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
					r.Value = item.BankDetails;
					col++;
				}

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow + count - 1, col]];
				r.Merge();
				// The number format is set on the whole column, not only this group's block.
				r.EntireColumn.NumberFormat = StringTable.dIT();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
				r.Value = item.Amount;
				col++;

				// col now points at the payment date column, with the payment amount right after
				// it. _currentRow advances once per payment, so after the last group it is the
				// first free row.
				foreach (PaymentEntry contractRow in item.Payments)
				{
					Excel.Range r1 = (Excel.Range)((Excel._Worksheet)sheet).Cells[_currentRow, col];
					r1.EntireColumn.NumberFormat = StringTable.BmZ();
					r1.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
					r1.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
					r1.Value = contractRow.Date;
					Excel.Range r2 = (Excel.Range)((Excel._Worksheet)sheet).Cells[_currentRow, col + 1];
					r2.EntireColumn.NumberFormat = StringTable.dIT();
					r2.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
					r2.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
					r2.Value = contractRow.Amount;

					_currentRow++;
				}

				progress.Invoke(StringTable.EHf(), ExcelExporter.ComputeProgress(step, counter++));
			}

			// Written at the first free row, directly under the last payment.
			WriteTotalsRow(sheet);

			progress.Invoke(StringTable.EHG(), 90);

			// Borders and AutoFit cover the header, data and totals rows across every configured
			// column.
			Excel.Range ExcelSelection = ((Excel._Worksheet)sheet).Range[sheet.Cells[1, 1], sheet.Cells[_currentRow, this.GetColumnTitles().Length]];
			ExcelSelection.EntireColumn.AutoFit();
			Excel.Borders border = ExcelSelection.Borders;
			border.LineStyle = Excel.XlLineStyle.xlContinuous;
			border.Weight = 2d;
			sheet.Cells.Font.Size = 11;
			sheet.Cells.WrapText = true;

			return true;
		}

		/// <summary>
		/// length is the count of columns before the amount column: 2 with no box checked, 5 with
		/// all three. The label is merged over those columns. _amountTotal goes to the amount
		/// column (length + 1) and _paymentTotal to the payment amount column (length + 3),
		/// skipping the date column between them.
		/// </summary>
		public void WriteTotalsRow(Excel.Worksheet sheet)
		{
			int length = _columnHeaders.Length - 3;
			Excel.Range r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, 1], sheet.Cells[_currentRow, length]];
			r.Merge();
			r.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
			r.Value = StringTable.azg();

			ExcelExporter.WriteCell((Excel.Range)sheet.Cells[_currentRow, length + 1], _amountTotal);
			ExcelExporter.WriteCell((Excel.Range)sheet.Cells[_currentRow, length + 3], _paymentTotal);

			((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, 1], sheet.Cells[_currentRow, length + 3]].Font.Bold = true;
		}

		#endregion DIALOGS
	}
}
