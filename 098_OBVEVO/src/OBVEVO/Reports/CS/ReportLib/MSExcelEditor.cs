using System;
using System.Collections;
using System.IO;
using System.Threading;

using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Reflection;

using log4net;


using Excel = Microsoft.Office.Interop.Excel;
using System.Globalization;


namespace OBVEVO.Reports.CS.ReportLib
{
	public class MSExcelEditor : IDocumentEditor
	{
		protected object MISSING = Missing.Value;
		protected Excel.Application _excelApp;
		protected Excel.Workbook _excelBook;
		protected Hashtable _cells;
		protected static ILog _log = LogManager.GetLogger("MSExcelEditor");

		private bool _showdocument = true;
		public bool ShowDocument
		{
			get { return _showdocument; }
			set { _showdocument = value; }
		}

		public MSExcelEditor()
		{ }

		public void OpenHtml(string tmpFileName, string dstFileName, string caption)
		{
			string _tmpfname = Path.GetFullPath(tmpFileName);
			// создадим COM-объекта вызовом ActiveX компонента по его PROGId "Excel.Application"
			_CreateExcelApp();

			CultureInfo _cultureInfo = Thread.CurrentThread.CurrentCulture;
			// The culture is switched to en-US around the Open and SaveAs calls and restored after
			// Quit or display; it is not restored if any of these calls throws.
			Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");

			// откроем tmp-html документ
			_excelBook = _excelApp.Workbooks.Open(_tmpfname, MISSING, MISSING, MISSING,
				MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING);

			// сохраним его под целевым именем, в случае отсутствия целевого имени
			//  сохраним со случайно-сгенерированным именем		
			object _dstfname = (dstFileName != string.Empty) ? dstFileName :
				Document._GenTmpName("xls", "xls");
			object _xlfname = Excel.XlFileFormat.xlWorkbookNormal;
			_excelBook.SaveAs(_dstfname, _xlfname, MISSING, MISSING, MISSING,
				MISSING, Excel.XlSaveAsAccessMode.xlNoChange, MISSING, MISSING, MISSING, MISSING);

			// Closing every workbook releases the source HTML file; the saved copy is then
			// reopened below only when the document is to be shown.
			_excelApp.Workbooks.Close();

			if (ShowDocument)
			{
				// Workbooks.Add uses the saved file as a template, so the user gets an unsaved
				// copy rather than the file itself, which is why a generated file can be deleted
				// right after.
				_excelBook = _excelApp.Workbooks.Add(_dstfname);
				// если имя файла случайно-сгенерированное, будем удалять файл с целевым именем
				if (dstFileName == string.Empty)
				{
					File.Delete(_dstfname.ToString());
				}
				_excelApp.ActiveWindow.Caption = caption;
				// Marking the book unsaved makes the application prompt for a file name when the
				// user closes it.
				_excelBook.Saved = false;
				_excelApp.Visible = true;
			}
			else
				Quit();

			Thread.CurrentThread.CurrentCulture = _cultureInfo;
			Disjoin();
		}

		private void _CreateExcelApp()
		{
			try
			{
				_excelApp = new Excel.Application();
			}
			catch (Exception ex)
			{
				throw new System.ApplicationException("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", ex);
			}
		}

		public void LoadXLS(string template, bool freadonly)
		{
			// создадим объекта Excel._Application
			if (_excelApp == null)
			{
				_CreateExcelApp();
			}

			string _tmp = template;
			object _fReadOnly = freadonly;
			_excelBook = _excelApp.Workbooks.Open(_tmp, MISSING, _fReadOnly, MISSING,
				MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING);
		}

		/// <summary>
		/// Процедура открытия документа для последующей обработки
		/// </summary>
		/// <param name="FileName">имя исходного xls-файла</param>
		/// <param name="caption">имя будущего окна с открытым документом</param>
		/// <param name="dstFileName">имя результирующего xls-файла</param>
		public void OpenXLS(string FileName, string caption, string dstFileName)
		{
			// логика процедуры
			// - создадим COM-объект Excel
			// - скопируем исходный xls-файл под целевым именем
			//   - снимем ReadOnly статус
			//   - откроем документ
			// - зададим заголовок окна

			_CreateExcelApp();
			// сделаем имя результирующего документа 
			String _newfilename = (dstFileName != string.Empty) ? dstFileName :
				Document._GenTmpName("xls", "xls");
			// если файл с результирующим именем существует, то сначало уничтожаем его
			if (File.Exists(_newfilename))
			{
				// File.Copy without overwrite would throw if the target already exists.
				File.Delete(_newfilename);
			}
			File.Copy(FileName, _newfilename);
			// теперь файл существует
			// проверим целевой документ на признак только чтение
			FileInfo _fileinfo = new FileInfo(_newfilename);
			// если файл с атрибутом только для чтения, то открытие завершится ошибкой
			if ((_fileinfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
				_fileinfo.Attributes = _fileinfo.Attributes ^ FileAttributes.ReadOnly;
			LoadXLS(_newfilename, false);

			_excelApp.ActiveWindow.Caption = caption;
		}

		public void IndexCells()
		{
			_cells = new Hashtable();

			Excel.Names _names = _excelBook.Names;

			Excel.Name _name;
			for (int i = 1; i <= _names.Count; i++)
			{
				// Names are one-based. On a duplicate upper-cased name, only the first is kept.
				_name = _names.Item(i, MISSING, MISSING);
				// Keys are upper-cased here, but SetCell looks them up as given, so callers must
				// pass upper-case names.
				string key = _name.Name.ToUpper();
				if (!_cells.ContainsKey(key))
					_cells.Add(key, _name);
			}
		}

		public ArrayList ScanCells()
		{
			return ScanCells(false);
		}

		public ArrayList ScanCells(bool all)
		{
			ArrayList _result = new ArrayList();

			Excel.Names _names = _excelBook.Names;

			for (int i = 1; i <= _names.Count; i++)
			{
				Excel.Name _name = _names.Item(i, MISSING, MISSING);
				string key = _name.Name;
				string[] keybuf = key.Split('.');
				// Only names of the form "prefix.field" whose prefix equals the configured
				// AppPrefix are listed; with all set the full name is returned, otherwise only the
				// part after the first dot, e.g. "P.Total" gives "Total".
				if (keybuf.Length > 1 && keybuf[0] == Config.TheInstance.AppPrefix)
				{
					string key2 = (all) ? key : keybuf[1];
					if (!_result.Contains(key2))
						_result.Add(key2);
				}

				// освободим COM-ссылку на имя сразу после использования
				// http://support.microsoft.com/default.aspx?scid=kb;EN-US;Q230464
				if (Marshal.IsComObject(_name)) Marshal.ReleaseComObject(_name);
				_name = null;
			}

			return _result;
		}

		public void ScanCells(string fname, ArrayList keys, bool all)
		{
			// A missing file leaves keys unchanged and starts no application.
			if (!File.Exists(fname)) return;
			LoadXLS(fname, true);
			IList names = ScanCells(all);
			foreach (string s in names)
			{
				if (!keys.Contains(s))
				{
					keys.Add(s);
				}
			}
			// Quit also releases the COM objects, so this editor must be loaded again before
			// further use.
			Quit();
		}

		/// <summary>
		/// Вставка значения в Excel-документ
		/// </summary>
		/// <param name="cellName">имя ячейки</param>
		/// <param name="Value">значение</param>
		public void SetCell(string cellName, string Value)
		{
			try
			{
				if (_cells.ContainsKey(cellName))
				{
					_log.DebugFormat("Request for replacing field {0}", cellName);
					(_cells[cellName] as Excel.Name).RefersToRange.Value = Value;
					// Each name is filled at most once; later calls with the same name do nothing.
					_cells.Remove(cellName);
				}
			}
			catch (Exception ex)
			{
				// Failures are logged and swallowed, so one bad cell does not stop the rest of the
				// fill.
				_log.Error("Error to insert values in a cell", ex);
			}
		}

		/// <summary>
		/// Запись итогового документа на диск
		/// </summary>
		public void Save()
		{
			if (_excelBook != null)
			{
				_excelBook.Save();
			}
		}

		/// <summary>
		/// Удаление всех неуправляемых ресурсов
		/// Освобождение памяти от Excel-файлов и COM-объектов
		/// Очистка памяти
		/// </summary>
		private void Disjoin()
		{
			// сначала, удалим все ссылки на объекты, которые были связаны с книгой
			if (_cells != null)
			{
				ArrayList keys = new ArrayList();
				foreach (string s in _cells.Keys)
					keys.Add(s);

				foreach (string s in keys)
				{
					// Keys are copied first because assigning into the Hashtable while enumerating
					// its keys would invalidate the enumerator.
					if (Marshal.IsComObject(_cells[s])) Marshal.ReleaseComObject(_cells[s]);
					_cells[s] = null;
				}
			}

			//потом, удалим ссылки на книгу
			if (_excelBook != null)
			{
				if (Marshal.IsComObject(_excelBook)) Marshal.ReleaseComObject(_excelBook);
				_excelBook = null;
			}

            //и наконец, удалим приложение
            if (_excelApp != null)
			{
				// The application is released last, after the objects obtained through it.
				if (Marshal.IsComObject(_excelApp)) Marshal.ReleaseComObject(_excelApp);
				_excelApp = null;
			}

			// обеспечить освобождение всех COM-объектов не на чем
			// поэтому используем механизм сборки мусора САМИ
			GC.Collect(GC.MaxGeneration);
			// ждем завершения сборки мусора
			GC.WaitForPendingFinalizers();
			// A second collection frees the wrappers whose finalizers ran during the wait.
			GC.Collect();
		}

        /// <summary>
        /// Показывает приложение
        /// </summary>
        public void Show()
        {
          	// пусть документ будет виден на экране
			_excelApp.Visible = true;
            // Releasing the references leaves the visible application running under the user's
            // control.
            Disjoin();
        }

		/// <summary>
		/// Процедура выгрузки документа из MSEXCEL
		/// </summary>
		public void Quit()
		{
            try
            {
			if (_excelApp != null)
			{
				// дабы не возиться с диалоговыми окнами при выходе
				if (_excelApp.ActiveWorkbook != null)
					_excelApp.ActiveWorkbook.Saved = true;
				_excelApp.Quit();
				Disjoin();
			}
            }
            catch { }
		}
	}

}
