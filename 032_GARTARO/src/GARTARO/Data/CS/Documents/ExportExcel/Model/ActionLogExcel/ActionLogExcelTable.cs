/*
 * Describes an Excel export of action log rows for one manager: file name, target folder, column
 * headers and widths, and date formatting of cells. PrepeData must run before Rows is read, as it
 * is where Rows is set from the export data. The folder is either fixed by the part constructor or
 * worked out lazily from the manager's storage folder.
 */
using Excel = Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using OBVEVO.Data;
using System.Data;
using OBVEVO.Data.BO;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.ActionLogExcel
{
	/// <summary>
	/// Таблица-экспортируемый объект журнала действий
	/// </summary>
	public class ActionLogExcelTable : IExportExcelTable
	{
		private Guid _managerId;

		private IEnumerable<LogsDS.LogsRow> _exportData;

		/// <summary>
		/// Date plus tick count keeps the names of repeated exports distinct.
		/// </summary>
		private string _fileName = $"Журнал_действий_пользователя_{DateTime.Now.ToShortDateString()}_{DateTime.Now.Ticks}.xlsx";

		/// <summary>
		/// Имя экспортируемого файла
		/// </summary>
		public string FileName => _fileName;

		private string _folderPath;

		/// <summary>
		/// Путь экспортируемого файла
		/// </summary>
		public string FolderPath
		{
			get
			{
				if (!string.IsNullOrEmpty(_folderPath))
					return _folderPath;

				// Computed on first read and cached; the assignment both stores and returns the
				// path.
				return _folderPath = Path.Combine(FileStorageBO.GetManagerFolderPath(_managerId), "Журнал действий пользователя");
			}
		}

		/// <summary>
		/// Наименования колонок
		/// </summary>
		public string[] ColumnNames { get; } =
		{
			"Время",
			"Должник",
			"Процедура",
			"Раздел",
			"Событие",
			"Пользователь",
			"Описание"
		};

		/// <summary>
		/// Размеры ячеек
		/// </summary>
		public double[] ColumnWidth { get; } =
		{
			18, 32, 11, 20, 30, 13, 135
		};

		/// <summary>
		/// Записи журнала
		/// </summary>
		public IEnumerable<IExportExcelRow> Rows { get; set; }

		/// <summary>
		/// Создание инстанса
		/// </summary>
		/// <param name="managerId">Id Арбитражного управляющего</param>
		/// <param name="exportData">Записи журнала для экспорта</param>
		public ActionLogExcelTable(Guid managerId, IEnumerable<LogsDS.LogsRow> exportData)
		{
			_managerId = managerId;
			_exportData = exportData;
		}

		public ActionLogExcelTable(Guid managerId, IEnumerable<LogsDS.LogsRow> exportData, string actionsGroupFolderName, int partNumber)
		{
			_managerId = managerId;
			_exportData = exportData;
			// Puts the file in a subfolder named by actionsGroupFolderName and names it by part
			// number instead of ticks.
			_folderPath = Path.Combine(Path.Combine(FileStorageBO.GetManagerFolderPath(_managerId), "Журнал действий пользователя"), actionsGroupFolderName);
			_fileName = $"Журнал_действий_пользователя_{DateTime.Now.ToShortDateString()}_часть_{partNumber}.xlsx";
		}
		public void SetFooter(Excel.Worksheet workSheet)
		{
		}

		public void PrepeData()
		{
			var list = new List<ActionLogExcelRow>();

			foreach (var row in _exportData)
				list.Add(new ActionLogExcelRow(row));

			// Newest entries come first; the sort is deferred and runs again each time Rows is
			// enumerated.
			Rows = list.OrderByDescending(e => e.RecordDate);
		}

		public bool ApplyCellFormatAndSetValue(Excel.Range formatRange, object excelRow)
		{
			// Only DateTime values are handled, which in these rows is the RecordDate cell; for
			// any other value it returns false and leaves the range untouched. The number format
			// is set on the whole column every time a date is written.
			if (excelRow is DateTime date)
			{
				formatRange.EntireColumn.NumberFormat = "DD/MM/YYYY hh:mm:ss";
				formatRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;

				formatRange.Value = date;
				return true;
			}

			return false;
		}

		public bool TableFilling(Action<string, int> TraceProgress, Excel.Worksheet workSheet)
		{
			return false;
		}
	}
}
