/*
 * Supplies the mail report to ExcelExporter through IWorksheetExporter: header titles, column
 * widths, output folder, file name and data rows. BuildRows, reached through ExportWorksheets,
 * collects incoming and outgoing mail of each selected procedure, either all of it or within the
 * settings' period, and turns every mail row into a ReportRow of eight cells. The formatting and
 * callback hooks do nothing or return false, so the exporter's default writing and formatting
 * always apply. Until BuildRows or SetRows runs, Rows returns null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using App.Data4;
using App.Data5;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;


namespace App.Reports
{
    public class ReportDataSource : IWorksheetExporter
    {
        #region Константы
        /// <summary>
        /// Eight titles, in the same order as the eight cells returned by ReportRow.FirstName.
        /// </summary>
        private static string[] headerTitles = new string[]
        {
			StringTable.cp(),
			StringTable.bDN(),
			StringTable.BTJ(),
			StringTable.BiM(),
			StringTable.EHk(),
			StringTable.EHL(),
			StringTable.Bey(),
			StringTable.EHl()
		};

        /// <summary>
        /// Widths follow the title order; 0 keeps Excel's width, so only columns 2, 5, 6, 7 and 8
        /// are sized.
        /// </summary>
        private static double[] columnWidths = new double[]
        {
			0.0,
			40.0,
			0.0,
			0.0,
			30.0,
			40.0,
			30.0,
			40.0
		};
        #endregion

        #region Поля
        private Guid ownerId;
        private ExportSettings settings;
        private string outputDirectory;

        /// <summary>
        /// Built once per instance from a resource format with the current short date and tick
        /// count.
        /// </summary>
        private string fileName = string.Format(StringTable.EHK(), DateTime.Now.ToShortDateString(), DateTime.Now.Ticks);

        private IEnumerable<IRowData> rows;

        #endregion

        public string[] HeaderTitles()
		{
			return headerTitles;
		}

		public double[] ColumnWidths()
		{
			return columnWidths;
		}

		public string FileName()
		{
			return fileName;
		}

		public string OutputDirectory()
		{
			if (!string.IsNullOrEmpty(outputDirectory))
			{
                return outputDirectory;
            }
			// Computed from the owner's document folder plus a fixed subfolder, then cached; an
			// empty cached value is computed again.
			return outputDirectory = System.IO.Path.Combine(DocumentPaths.GetFullFilePathById(ownerId, null), StringTable.aVz());
		}

		public IEnumerable<IRowData> Rows()
		{
			return rows;
		}

		public void SetRows(IEnumerable<IRowData> items)
		{
			rows = items;
		}

		public ReportDataSource(Guid ownerId, ExportSettings settings)
		{
			this.ownerId = ownerId;
			this.settings = settings;
		}

		public void BuildRows()
		{
			List<ReportRow> list = new List<ReportRow>();
			// A date that fails to parse is left as DateTime.MinValue; the dates are used only
			// when ForAllTime is false.
			DateTime.TryParse(settings.PeriodStartDate, out DateTime startDate);
			DateTime.TryParse(settings.PeriodFinishDate, out DateTime finishDate);
			// Only procedures marked Selected on the page contribute rows.
			var selected = from procedure in settings.ProcedureList
							 where procedure.Selected
							 select procedure;
			foreach (ProcedureItem item in selected)
			{
				IncomingMailDataSet incoming;
				MailOutDataSet outgoing;
				if (settings.ForAllTime)
				{
					incoming = DocumentRepository.GetDocumentsWithConnection(item.ProcedureId, null);
					outgoing = RecordRepository3.LoadByGuidOn(item.ProcedureId, null);
				}
				else
				{
                    incoming = DocumentRepository.GetDocumentsBetween(item.ProcedureId, startDate, finishDate);
					outgoing = RecordRepository3.LoadByCreatedBetween(item.ProcedureId, startDate, finishDate);
				}
				foreach (IncomingMailDataSet.IncomingMailRow mail in incoming.A)
				{
					list.Add(new ReportRow(item, mail));
				}
				foreach (MailOutDataSet.MailOutRow mail in outgoing.MailOutTable)
				{
					list.Add(new ReportRow(item, mail));
				}
			}
			// Sorted by manager short name, then debtor short name, then newest date first; the
			// query is deferred and runs each time the exporter enumerates it.
			SetRows(from row in list
			  orderby row.ShortManagerName(), row.ShortDebtorName(), row.Date() descending
			  select row);
		}

		/// <summary>
		/// Empty, so ExcelExporter applies its own borders, fonts and widths.
		/// </summary>
		public void FormatWorksheet(Excel.Worksheet worksheet)
		{
		}

		/// <summary>
		/// Returning false makes ExcelExporter write every cell with WriteCell.
		/// </summary>
		public bool TryFormatCell(Excel.Range range, object value)
		{
			return false;
		}

		/// <summary>
		/// Returning false makes ExcelExporter write the rows itself.
		/// </summary>
		public bool TryWriteCells(System.Action<string, int> progress, Excel.Worksheet worksheet)
		{
			return false;
		}

		string IWorksheetExporter.GetExportName()
		{
			return FileName();
		}

		string IWorksheetExporter.GetExportPath()
		{
			return OutputDirectory();
		}

		string[] IWorksheetExporter.GetExportRows()
		{
			return HeaderTitles();
		}

		double[] IWorksheetExporter.GetExportColumns()
		{
			return ColumnWidths();
		}

		IEnumerable<IRowData> IWorksheetExporter.GetExportSheets()
		{
			return Rows();
		}

		void IWorksheetExporter.SetExportSheets(IEnumerable<IRowData> items)
		{
			SetRows(items);
		}

		void IWorksheetExporter.ExportWorksheets()
		{
			BuildRows();
		}

		void IWorksheetExporter.ExportSheet(Excel.Worksheet worksheet)
		{
			FormatWorksheet(worksheet);
		}

		bool IWorksheetExporter.ExportRange(Excel.Range range, object value)
		{
			return TryFormatCell(range, value);
		}

		bool IWorksheetExporter.ExportWithCallback(System.Action<string, int> progress, Excel.Worksheet worksheet)
		{
			return TryWriteCells(progress, worksheet);
		}
	}
	/// <summary>
	/// One report line: the procedure's manager and debtor names plus the details of a single
	/// incoming or outgoing mail row.
	/// </summary>
	public class ReportRow : IRowData
	{
		private Guid managerId;

		private Guid procedureId;

		private string shortManagerName;

		private string shortDebtorName;

		private string kind;

		private string debtorName;

		private DateTime date;

		private string number;

		private string status;

		private string filePath;

		public Guid ManagerId()
		{
			return managerId;
		}

		public void SetManagerId(Guid value)
		{
			managerId = value;
		}

		public Guid ProcedureId()
		{
			return procedureId;
		}

		public void SetProcedureId(Guid value)
		{
			procedureId = value;
		}

		public string ShortManagerName()
		{
			return shortManagerName;
		}

		public void SetShortManagerName(string value)
		{
			shortManagerName = value;
		}

		public string ShortDebtorName()
		{
			return shortDebtorName;
		}

		public void SetShortDebtorName(string value)
		{
			shortDebtorName = value;
		}

		public string Kind()
		{
			return kind;
		}

		public void SetKind(string value)
		{
			kind = value;
		}

		public string DebtorName()
		{
			return debtorName;
		}

		public void SetDebtorName(string value)
		{
			debtorName = value;
		}

		public DateTime Date()
		{
			return date;
		}

		public void SetDate(DateTime value)
		{
			date = value;
		}

		public string Number()
		{
			return number;
		}

		public void SetNumber(string value)
		{
			number = value;
		}

		public string Status()
		{
			return status;
		}

		public void SetStatus(string value)
		{
			status = value;
		}

		public string FilePath()
		{
			return filePath;
		}

		public void SetFilePath(string value)
		{
			filePath = value;
		}

		/// <summary>
		/// Copies the fields shared by both mail kinds; it runs before each public constructor's
		/// body, so ProcedureId is set before BuildFilePath reads it.
		/// </summary>
		private ReportRow(ProcedureItem item)
		{
			SetManagerId(item.ManagerId);
			SetProcedureId(item.ProcedureId);
			SetShortManagerName(item.ShortManagerName);
			SetShortDebtorName(item.ShortDebtorName);
		}

		public ReportRow(ProcedureItem item, IncomingMailDataSet.IncomingMailRow mail)
			: this(item)
		{
			SetKind(StringTable.EHM());
			// Each value falls back to an empty string, or to DateTime.MinValue for the date, when
			// its check on the mail row returns true.
			SetDebtorName(mail.N() ? string.Empty : mail.B);
			SetDate(mail.R() ? DateTime.MinValue : mail.D);
			SetNumber(mail.O() ? string.Empty : mail.b);
			SetStatus(mail.P() ? string.Empty : mail.C);
			SetFilePath(BuildFilePath(mail.A, RecordHelper.ProcedureKind.A, mail.K));
		}

		public ReportRow(ProcedureItem item, MailOutDataSet.MailOutRow mail)
			: this(item)
		{
			SetKind(StringTable.EHm());
			// The outgoing row fills the same cells: subject, creation date, body and sender, with
			// the same fallbacks for null columns.
			SetDebtorName(mail.IsSubjectNull() ? string.Empty : mail.Subject);
			SetDate(mail.IsCreatedOnNull() ? DateTime.MinValue : mail.CreatedOn);
			SetNumber(mail.IsBodyNull() ? string.Empty : mail.Body);
			SetStatus(mail.IsSenderNull() ? string.Empty : mail.Sender);
			SetFilePath(BuildFilePath(mail.Id, RecordHelper.ProcedureKind.a, mail.IsHtml));
		}

		/// <summary>
		/// Only when hasFile is true does it return the procedure's document folder, a fixed
		/// subfolder, a subfolder chosen by the kind and the mail id as file name; otherwise it
		/// returns an empty string.
		/// </summary>
		private string BuildFilePath(Guid id, RecordHelper.ProcedureKind procedureKind, bool hasFile)
		{
			if (hasFile)
			{
				return Path.Combine(DocumentPaths.GetDocumentFolder(ProcedureId(), null), StringTable.aKf(), (procedureKind == RecordHelper.ProcedureKind.A) ? StringTable.aKG() : StringTable.aKg(), id.ToString());
			}
			return string.Empty;
		}

		/// <summary>
		/// Cells in header order; Date stays a DateTime, so WriteCell gives it the date format.
		/// </summary>
		public object[] FirstName()
		{
			return new object[8]
			{
			ShortManagerName(),
			ShortDebtorName(),
			Kind(),
			DebtorName(),
			Date(),
			Number(),
			Status(),
			FilePath()
			};
		}
	}
}
