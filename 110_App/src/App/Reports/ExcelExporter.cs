/*
 * Builds an Excel workbook through COM automation from an IWorksheetExporter source, saves it and
 * opens the saved file. StartExport runs Run on a background thread; Run has the source prepare
 * its rows, then ExportToExcel writes header titles into row 1 and data rows beneath, formats the
 * table, applies column widths and saves to the source's path. The source may take over all
 * writing (ExportWithCallback) or single cells (ExportRange); when it returns false the exporter's
 * own writing is used. currentRow and progressStep are shared by ExportToExcel, WriteRows and
 * ComputeProgress, so ExportToExcel sets both before any data row is written.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using AmaCore;
using App.Core2;
using App.Data5;
using App.Resources;
using Excel;
using log4net;

namespace App.Reports
{
	public class ExcelExporter : ReportWorker
	{
		private static readonly ILog Log = LogManager.GetLogger(typeof(ExcelExporter));

		private readonly IWin32Window owner;

		private readonly IWorksheetExporter source;

		/// <summary>
		/// 1-based sheet row last written; row 1 holds the header.
		/// </summary>
		private int currentRow;

		/// <summary>
		/// Percent added to the progress bar per sheet row.
		/// </summary>
		private double progressStep;

		public ExcelExporter(IWin32Window owner, IWorksheetExporter source)
		{
			this.owner = owner;
			this.source = source;
		}

		private void ReportProgress(string message, int percent)
		{
			Progress.A(percent);
			Progress.A(message);
		}

		private void ExportToExcel()
		{
			ReportProgress(StringTable.EHe(), 20);
			Excel.Application application = null;
			Excel.Workbook workbook = null;
			Excel.Worksheet worksheet = null;
			try
			{
				Excel.ApplicationClass applicationClass = new Excel.ApplicationClass();
				// Excel stays hidden and shows no dialogs, so nothing waits for user input on the
				// background thread.
				applicationClass.Visible = false;
				applicationClass.DisplayAlerts = false;
				application = applicationClass;
				workbook = application.Workbooks.Add(Type.Missing);
				worksheet = (Excel.Worksheet)workbook.ActiveSheet;
				worksheet.Name = StringTable.BmY();
				ReportProgress(StringTable.EHF(), 30);
				currentRow = 1;
				// Example: 4 data rows give 50 / 5 = 10 per row, so the header reports 40 + 1 * 10
				// = 50 and the last data row, in row 5, reports 90.
				progressStep = 50.0 / ((double)Enumerable.Count(source.GetExportSheets()) + 1.0);
				// One header title per column, so the number of titles also fixes the width of the
				// bordered table below.
				for (int i = 1; i <= source.GetExportRows().Length; i++)
				{
					Excel.Range range = (Excel.Range)worksheet.Cells[currentRow, i];
					range.Value = source.GetExportRows()[i - 1];
					range.HorizontalAlignment = Excel.Constants.xlCenter;
					range.VerticalAlignment = Excel.Constants.xlCenter;
				}
				ReportProgress(StringTable.EHf(), ComputeProgress(progressStep, currentRow));
				// When the source returns true it has filled and formatted the sheet itself, so
				// default rows, borders and fonts are skipped; column widths and saving still
				// happen.
				if (!source.ExportWithCallback(ReportProgress, worksheet))
				{
					WriteRows(worksheet);
					source.ExportSheet(worksheet);
					ReportProgress(StringTable.EHG(), 90);
					// Spans from A1 to the last written row and the last header column.
					Excel.Range tableRange = worksheet.get_Range((object)worksheet.Cells[1, 1], (object)worksheet.Cells[currentRow, source.GetExportRows().Length]);
					((Excel.Range)tableRange).EntireColumn.AutoFit();
					Excel.Borders borders = ((Excel.Range)tableRange).Borders;
					borders.LineStyle = XlLineStyle.xlContinuous;
					borders.Weight = 2.0;
					worksheet.Cells.Font.Size = 11;
					worksheet.Cells.WrapText = true;
				}
				ApplyColumnWidths(worksheet);
				ReportProgress(StringTable.EHg(), 95);
				// CreateDirectory does nothing when the folder already exists.
				Directory.CreateDirectory(source.GetExportPath());
				workbook.SaveAs(Path.Combine(source.GetExportPath(), source.GetExportName()), Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
				workbook.Close(Type.Missing, Type.Missing, Type.Missing);
				// Nulling each reference after Close and Quit keeps the finally block from closing
				// or quitting it a second time.
				workbook = null;
				application.Quit();
				application = null;
				ReportProgress(StringTable.EHH(), 100);
				// Opens the saved file with the application associated with its extension.
				Process.Start(Path.Combine(source.GetExportPath(), source.GetExportName()));
				Progress.A(Priority.Level4);
				return;
			}
			catch (COMException ex)
			{
				// A COM error whose lowercased message contains the resource text is shown as
				// information; any other COM error is logged and rethrown wrapped, and Run's
				// handler then shows it.
				if (ex.Message.ToLower().Contains(StringTable.CZZ()))
				{
					Log.Error(StringTable.CZz(), ex);
					MessageDisplay.ShowInformation(owner, StringTable.CZz());
					Progress.A(Priority.Level1);
				}
				else
				{
					Log.Error(StringTable.EHh(), ex);
					throw new Exception(StringTable.EHh(), ex);
				}
				return;
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.EHh(), ex);
				MessageDisplay.ShowExceptionDialog(StringTable.EHh(), ex, null);
				Progress.A(Priority.Level1);
				return;
			}
			finally
			{
				// Also runs after success, when both references are already null; after a failure
				// it closes the workbook without saving and quits Excel, ignoring COM errors so
				// the earlier outcome stands.
				worksheet = null;
				if (workbook != null)
				{
					try { workbook.Close(false, Type.Missing, Type.Missing); }
					catch (COMException) { }
				}
				workbook = null;
				if (application != null)
				{
					try { application.Quit(); }
					catch (COMException) { }
				}
				application = null;
			}
		}

		private void ApplyColumnWidths(Excel.Worksheet worksheet)
		{
			// Index i maps to sheet column i + 1; a width of 0 keeps Excel's width for that
			// column.
			for (int i = 0; i < source.GetExportColumns().Length; i++)
			{
				double width = source.GetExportColumns()[i];
				if (width != 0.0)
				{
					((Excel.Range)((Excel._Worksheet)worksheet).Columns[i + 1]).ColumnWidth = width;
				}
			}
		}

		private void WriteRows(Excel.Worksheet worksheet)
		{
			foreach (IRowData item in source.GetExportSheets())
			{
				// Incremented before writing, so the first data row lands in row 2 under the
				// header.
				currentRow++;
				for (int i = 1; i <= item.FirstName().Length; i++)
				{
					object value = item.FirstName()[i - 1];
					Excel.Range range = (Excel.Range)((Excel._Worksheet)worksheet).Cells[currentRow, i];
					// The source may write the cell itself; only when it returns false does
					// WriteCell set the value.
					if (!source.ExportRange(range, value))
					{
						WriteCell(range, value);
					}
				}
				ReportProgress(StringTable.EHf(), ComputeProgress(progressStep, currentRow));
			}
		}

		/// <summary>
		/// The number format for dates and decimals is applied to the entire column, not only to
		/// this cell.
		/// </summary>
		public static void WriteCell(Excel.Range range, object value)
		{
			switch (value)
			{
			case DateTime dateTime:
				((Excel.Range)range).EntireColumn.NumberFormat = StringTable.BmZ();
				range.HorizontalAlignment = Excel.Constants.xlCenter;
				range.Value = dateTime;
				break;
			case decimal number:
				((Excel.Range)range).EntireColumn.NumberFormat = StringTable.dIT();
				range.HorizontalAlignment = Excel.Constants.xlRight;
				range.Value = number;
				break;
			case string text:
				range.HorizontalAlignment = Excel.Constants.xlLeft;
				range.Value = text;
				break;
			default:
				range.Value = value.ToString();
				break;
			}
		}

		public static int ComputeProgress(double step, int row)
		{
			return 40 + (int)((double)row * step);
		}

		private void Run()
		{
			try
			{
				// ExportWorksheets must run before ExportToExcel, which reads the rows it
				// prepares.
				ReportProgress(StringTable.EHI(), 10);
				source.ExportWorksheets();
				ExportToExcel();
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.EHi(), ex);
				MessageDisplay.ShowExceptionDialog(StringTable.EHi(), ex, null);
				Progress.A(Priority.Level1);
			}
		}

		public void StartExport()
		{
			// A background thread doesn't keep the process alive on exit; failures are reported
			// inside Run rather than thrown to the caller.
			Thread thread = new Thread(Run);
			thread.IsBackground = true;
			Progress.A(Priority.Level0);
			Progress.a(100);
			thread.Start();
		}
	}
}
