/*
 * Exports a flat list of counterparties to a worksheet through IWorksheetExporter, one row per
 * distinct counterparty under thirteen fixed columns. BuildSections drops duplicates and sorts the
 * rest into the sections. WriteSheetContent then writes a numbered row for each, filling gaps with
 * a string-table placeholder through the FormatValue overloads and FormatDetails. No totals row is
 * written, because the ExportSheet hook does nothing. BuildSections or SetSections must run before
 * WriteSheetContent, which reads the sections.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using App.Data5;
using App.Resources;
using DataAccess;

using Excel = Microsoft.Office.Interop.Excel;

namespace App.Reports
{
	public class SimpleRequisitesReport : IWorksheetExporter
	{
		/// <summary>
		/// The column layout is static and fixed here, so the constructor only stores its
		/// arguments.
		/// </summary>
		public SimpleRequisitesReport(Guid ownerId, IEnumerable<Counterparty> items)
		{
			_ownerId = ownerId;
			_items = items;
		}

		private readonly Guid _ownerId;
		private readonly IEnumerable<Counterparty> _items;
		private IEnumerable<IRowData> _sections;
		private string _filePath;
		/// <summary>
		/// The file name is built once from the current tick count and cached, so each instance
		/// keeps the name from its first call.
		/// </summary>
		private int _currentRow;			private string _fileName = string.Empty;		public string GetFileName()
		{
			if (string.IsNullOrEmpty(_fileName))
			{
				_fileName = String.Format(StringTable.EHT(), DateTime.Now.Ticks);
			}

			return _fileName;
		}
		#region IFormer
		/// <summary>
		/// Returns false for any range and selection.
		/// </summary>
		public bool CanFormatCell(Excel.Range r, object selection)
		{
			return false;
		}
		/// <summary>
		/// Keeps the first counterparty seen for each LastName value and drops later ones with the
		/// same key. The result is a deferred query ordered by Code, evaluated again each time the
		/// sections are enumerated.
		/// </summary>
		public void BuildSections()
		{
			var unique = new Dictionary<Guid, Counterparty>();

			foreach (Counterparty item in _items)
			{
				if (!unique.ContainsKey(item.LastName))
					unique.Add(item.LastName, item);
			}
			SetSections(unique.Select(pair => pair.Value).OrderBy(unit => unit.Code));
		}

		/// <summary>
		/// Empty, so ExportSheet leaves the sheet unchanged for this report.
		/// </summary>
		public void WriteSummaryRow(Excel.Worksheet sheet)
		{
		}

		public IEnumerable<IRowData> GetSections()
		{
			return _sections;
		}

		public void SetSections(IEnumerable<IRowData> sections)
		{
			_sections = sections;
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

			// Cached on the first call: the account folder of _ownerId plus a fixed file name.
			return _filePath = System.IO.Path.Combine(DocumentPaths.GetFirstAccountPath(_ownerId), StringTable.avE());
		}

		/// <summary>
		///     Заголовки колонок.
		/// </summary>
		public string[] GetColumnTitles() => _columnHeaders;

		public double[] GetColumnWidths() => _columnWidths;

		#endregion IFormer

		#region IWorksheetExporter

		string IWorksheetExporter.GetExportName() => GetFileName();

		string IWorksheetExporter.GetExportPath() => GetFilePath();

		string[] IWorksheetExporter.GetExportRows() => GetColumnTitles();

		double[] IWorksheetExporter.GetExportColumns() => GetColumnWidths();

		IEnumerable<IRowData> IWorksheetExporter.GetExportSheets() => GetSections();

		void IWorksheetExporter.SetExportSheets(IEnumerable<IRowData> sections) => SetSections(sections);

		void IWorksheetExporter.ExportWorksheets() => BuildSections();

		bool IWorksheetExporter.ExportWithCallback(Action<string, int> progress, Excel.Worksheet sheet) => WriteSheetContent(progress, sheet);

		bool IWorksheetExporter.ExportRange(Excel.Range r, object selection) => CanFormatCell(r, selection);

		void IWorksheetExporter.ExportSheet(Excel.Worksheet sheet) => WriteSummaryRow(sheet);

		#endregion IWorksheetExporter

		#region DIALOGS

		#region some stuff
		/// <summary>
		/// Заголовки колонок.
		/// </summary>
		private static readonly string[] _columnHeaders =
		{
			StringTable.@and(),
			StringTable.CeA(),
			StringTable.EHt(),
			StringTable.EHU(),
			StringTable.Bwl(),
			StringTable.EHu(),
			StringTable.BwX(),
			StringTable.BCw(),
			StringTable.Mw(),
			StringTable.EHV(),
			StringTable.EHv(),
			StringTable.EHW(),
			StringTable.BDD()
		};
		/// <summary>
		/// Ширина колонок.
		/// </summary>
		private static readonly double[] _columnWidths =
		{
			5,
			50,
			10,
			15,
			15,
			15,
			15,
			25, 25, 40,
			40, 35, 40,
		};
		#endregion
		/// <summary>
		/// Row 1 is bolded across all thirteen columns, and each counterparty then fills one row
		/// starting at row 2. _currentRow is raised before writing, so column 1 holds _currentRow -
		/// 1, a running number 1, 2, 3 in section order. Progress is reported only once, at 90,
		/// after all rows.
		/// </summary>
		public bool WriteSheetContent(Action<string, int> progress, Excel.Worksheet sheet)
		{
			((Excel._Worksheet)sheet).Range[sheet.Cells[1, 1], sheet.Cells[1, _columnHeaders.Length]].Font.Bold = true;

			int firstRow = 1;

			_currentRow = firstRow;
			foreach (Counterparty item in GetSections().Cast<Counterparty>())
			{
				int col = 1;
				_currentRow += 1;
				// A one-cell range, so Merge leaves it a single cell.
				Excel.Range r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
				r.Value = _currentRow - 1;
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = item.Title;
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
				r.Value = item.Code;
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				// The format is set on the entire column on every pass; column 7 uses the same
				// format.
				r.EntireColumn.NumberFormat = StringTable.BmZ();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = this.FormatValue(item.IsActive);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				// Columns 5 and 6 use the same format that RequisitesReport applies to its INN and
				// OGRN columns.
				r.EntireColumn.NumberFormat = StringTable.MX();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = this.FormatValue(item.Owner);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.EntireColumn.NumberFormat = StringTable.MX();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = this.FormatValue(item.Notes);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.EntireColumn.NumberFormat = StringTable.BmZ();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
				// The date here and the details in the next column are filled only for the default
				// counterparty; all others get an empty string, not the placeholder.
				r.Value = item.IsDefault ? this.FormatValue(item.CreatedOn) : string.Empty;
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = item.IsDefault ? this.FormatDetails(item) : string.Empty;
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = this.FormatValue(item.Kpp);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = this.FormatValue(item.Okpo);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = this.FormatValue(item.Ogrn);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				// Column 12 joins the legal and postal addresses, and column 13 writes
				// ActualAddress as is, with no placeholder for an empty value.
				r.Value = this.FormatValue(item);
				col++;

				r = ((Excel._Worksheet)sheet).Range[sheet.Cells[_currentRow, col], sheet.Cells[_currentRow, col]];
				r.Merge();
				r.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
				r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
				r.Value = item.ActualAddress;

			}

			progress.Invoke(StringTable.EHG(), 90);

			// With no sections _currentRow stays 1, so only the header row gets borders.
			Excel.Range ExcelSelection = ((Excel._Worksheet)sheet).Range[sheet.Cells[1, 1], sheet.Cells[_currentRow, this.GetColumnTitles().Length]];
			ExcelSelection.EntireColumn.AutoFit();
			Excel.Borders border = ExcelSelection.Borders;
			border.LineStyle = Excel.XlLineStyle.xlContinuous;
			border.Weight = 2d;
			sheet.Cells.Font.Size = 11;
			sheet.Cells.WrapText = true;

			return true;
		}
		#region Common Helpers
		/// <summary>
		/// Each non-empty address ends with a line break, so two addresses give two lines plus a
		/// trailing newline. With both empty the result is an empty string, not the placeholder.
		/// </summary>
		private string FormatValue(Counterparty item)
		{
			if (item == null) return null;
			StringBuilder str = new StringBuilder();
			if (!string.IsNullOrEmpty(item.LegalAddress))
			{
				str.AppendLine(item.LegalAddress);
			}
			if (!string.IsNullOrEmpty(item.PostalAddress))
			{
				str.AppendLine(item.PostalAddress);
			}
			return str.ToString();
		}

		/// <summary>
		/// Returns null for a null or non-default counterparty. When Fax, Email and Inn are all
		/// blank, the placeholder comes back only if UpdatedOn is unset; with UpdatedOn set, the
		/// result is just the leading prefix. Otherwise Email, Fax and Inn are appended in that
		/// order, each with its own separator string. Whitespace-only values count as blank here.
		/// </summary>
		private string FormatDetails(Counterparty item)
		{
			if (item == null || !item.IsDefault)
			{
				return null;
			}

			if (string.IsNullOrWhiteSpace(item.Fax) && string.IsNullOrWhiteSpace(item.Email) && string.IsNullOrWhiteSpace(item.Inn))
			{
				if (item.UpdatedOn == default(DateTime))
				{
					return StringTable.diu();
				}
			}

			StringBuilder str = new StringBuilder(StringTable.BCW());
			if (!string.IsNullOrWhiteSpace(item.Email))
			{
				str.Append(StringTable.d() + item.Email);
			}

			if (!string.IsNullOrWhiteSpace(item.Fax))
			{
				str.Append(StringTable.d() + item.Fax);
			}

			if (!string.IsNullOrWhiteSpace(item.Inn))
			{
				str.Append(StringTable.bMR() + item.Inn + StringTable.d());
			}

			return str.ToString();
		}

		/// <summary>
		/// Null or empty becomes the placeholder; whitespace-only strings pass through unchanged.
		/// </summary>
		private string FormatValue(string s)
		{
			if (string.IsNullOrEmpty(s))
			{
				return StringTable.diu();
			}

			return s;
		}
		/// <summary>
		/// default(DateTime) marks a missing date and becomes the placeholder; other dates use the
		/// current culture's short date format.
		/// </summary>
		private string FormatValue(DateTime date)
		{
			if (date == default(DateTime))
			{
				return StringTable.diu();
			}

			return date.ToShortDateString();
		}
		#endregion
		#endregion DIALOGS
	}
}
