/*
 * Drives Excel through COM interop for report output. OpenHtml converts generated HTML into a
 * workbook file and optionally shows it to the user. OpenXLS copies a template and opens the copy;
 * IndexCells then maps upper-cased defined names to cells so SetCell can fill each named cell
 * once, and Save, Show or Quit finish the job. ScanCells lists defined names carrying the
 * configured application prefix. Disjoin releases every held COM reference and forces garbage
 * collection so the runtime drops its wrappers.
 */
#region Using

using System;
using System.IO;
using System.Collections;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using Excel;
using log4net;

#endregion

namespace GALRIRIX.ReportLib
{
    /// <summary>
    /// Класс для поддержки MS Excel
    /// </summary>
    public class MSExcelEditor : IDocumentEditor
    {
        /// <summary>
        /// Создание объекта (приложение)
        /// </summary>
        protected Excel.ApplicationClass _excelApp;
        
        /// <summary>
        /// объект - документ
        /// </summary>
        protected Excel.Workbook _excelBook;
        
        /// <summary>
        /// Missing.Value fills the optional parameters of the COM calls.
        /// </summary>
        protected object MISSING = System.Reflection.Missing.Value;
        
        /// <summary>
        /// Список маркеров и соответствющих им ячеек в файле
        /// </summary>
        protected Hashtable _cells;
        
        /// <summary>
        /// флаг, показать ли результирующий Excel-документ на экран
        /// </summary>
        private bool _showdocument = true;

        /// <summary>
        /// показать ли результирующий Excel-документ на экран
        /// </summary>
        public bool ShowDocument
        {
            get
            {
                return _showdocument;
            }
            set
            {
                _showdocument = value;
            }
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public MSExcelEditor()
        {}
        
        /// <summary>
        /// The HTML is opened under en-US culture and saved in normal workbook format, to
        /// dstFileName or, when that is empty, to a temporary xls&lt;ticks&gt;.xls. All workbooks
        /// are then closed.
        /// </summary>
        public void OpenHtml(string tmpFileName, string dstFileName, string caption)
        {
            string fullSrcFileName = Path.GetFullPath(tmpFileName);
    
            _CreateExcelApp();
        
            // сохраняем культуру пользователя
            CultureInfo currUserCulture = Thread.CurrentThread.CurrentCulture;

            // устанавливаем en-US, если ни былы тут  ошибки
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");

            _excelBook = _excelApp.Workbooks.Open(fullSrcFileName, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING);

            // eсли dstFileName не пустой, то используем его 
            object fname = dstFileName != string.Empty ? dstFileName : Document._GenTmpName("xls","xls");

            /// конвертируем из HTML в файл MS Excel
            object fileformat = XlFileFormat.xlWorkbookNormal;
            _excelBook.SaveAs(fname, fileformat, MISSING, MISSING, MISSING, MISSING, XlSaveAsAccessMode.xlNoChange, MISSING, MISSING, MISSING, MISSING);

            _excelApp.Workbooks.Close();
        
            if (ShowDocument)
            {
                // Workbooks.Add with a file creates a new workbook based on it, so the temporary
                // file can be deleted right after. Saved=false leaves the new book marked as
                // changed.
                _excelBook = _excelApp.Workbooks.Add(fname);
                if (dstFileName == string.Empty)
                {
                    File.Delete(fname.ToString());
                }
                _excelApp.ActiveWindow.Caption = caption;
                _excelBook.Saved = false;
                _excelApp.Visible = true;
            }
            else
            {
                // When the document is not shown, the application is closed at once.
                Quit();
            }

            // востанавливаем пользовательскую культуру, 
            // иначе могут быть проблемы с отображением печати и сохранением документа
            Thread.CurrentThread.CurrentCulture = currUserCulture;

            // References are released in both branches; when shown, the user keeps the visible
            // Excel window.
            Disjoin();
        }
        
        private void _CreateExcelApp()
        {
			try
			{
				// A creation failure is rethrown as ApplicationException with the COM error as the
				// inner exception.
				_excelApp = new ApplicationClass();
			}
			catch (Exception e)
			{
				throw new ApplicationException(
					@"Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", e);
			}
        }

        public void LoadXLS(string template, bool freadonly)
        {
            // The application is created lazily, so repeated ScanCells calls reuse one that is
            // already running.
            if (_excelApp == null)
            {
                _CreateExcelApp();
            }

            _excelBook = _excelApp.Workbooks.Open(template, MISSING, freadonly, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING, MISSING);
        }

        public void OpenXLS(string FileName, string caption, string dstFileName)
        {
            // Unlike LoadXLS, OpenXLS always starts a new application.
            _CreateExcelApp();

            // eсли dstFileName не пустой, то испольхуем его 
            object fname = dstFileName != string.Empty ? dstFileName : Document._GenTmpName("xls", "xls"); 

            if (File.Exists(fname.ToString()))
            {
                File.Delete(fname.ToString());
            }

            // The template is copied over any existing target, so the template itself is never
            // edited.
            File.Copy(FileName, fname.ToString()); //сохраняем во временном файле, чтобы не портить template

            FileInfo fi = new FileInfo(fname.ToString());
            // The bit is toggled with XOR only after the check confirms it is set, so the copy
            // always ends up writable before it is opened for editing.
            if ( (fi.Attributes & System.IO.FileAttributes.ReadOnly) == FileAttributes.ReadOnly ) 
            {
                fi.Attributes ^= FileAttributes.ReadOnly;
            }
            LoadXLS(fname.ToString(), false);

            _excelApp.ActiveWindow.Caption = caption;
        }

        public void IndexCells()
        {

            // Rebuilds the map from scratch. The COM collection is 1-based, keys are upper-cased,
            // and for duplicate names the first one is kept.
            _cells= new Hashtable();
        
            // строим хеш-таблицу Имя-Ячейка...
            Names objs = ((Excel.WorkbookClass)_excelBook).Names;
          
            for (int i = 1; i <= objs.Count; i++)
            {
                Name obj = objs.Item(i, MISSING, MISSING);
                string name = obj.Name.ToUpper();

                if (!_cells.ContainsKey(name))
                {
                    _cells.Add(name, obj);
                }
            }
        }

        public ArrayList ScanCells()
        {
          return ScanCells(false);
        }

        public ArrayList ScanCells(bool all)
        {

            ArrayList elemNames = new ArrayList();

            Excel.Names objs = ((Excel.WorkbookClass)_excelBook).Names;
          
            for (int i = 1; i <= objs.Count; i++)
            {
                Excel.Name obj = objs.Item(i, MISSING, MISSING);
                string val = obj.Name;
                string[] vals = val.Split('.');
                // Only names of the form prefix-dot-rest count. For example, with prefix P,
                // 'P.total' gives 'total' ('P.total' when all is true), while 'total' alone is
                // skipped; the prefix comparison is case-sensitive.
                if (vals.Length > 1 && vals[0] == Config.TheInstance.AppPrefix)
                {
                    string name = all ? val : vals[1];
                    if ( !elemNames.Contains(name) )			
                    {          
                        elemNames.Add(name);
                    }
                }

                // Each Name is released right after reading, since none are kept in _cells.
                Marshal.ReleaseComObject(obj);
                obj = null;
            }

            return elemNames;
        }

        public void ScanCells(string fname, ArrayList keys, bool all)
        {
            if (File.Exists(fname))
            {
                // The file is opened read-only and the application is closed afterwards, so keys,
                // kept free of duplicates, is the only result.
                LoadXLS(fname, true);
					
                foreach(string obj in ScanCells(all))
                {
                    if (!keys.Contains(obj))
                    {
                        keys.Add(obj);
                    }
                }
					
                this.Quit();
            }
        }
        
        public void SetCell(string cellName, string Value)
        {
            try
            {
                // IndexCells must have run first, and since it upper-cased the keys, cellName must
                // be upper-case. A name that is not found is ignored.
                if (_cells.ContainsKey(cellName))
                {
                    _log.DebugFormat("Request for replacing field {0}", cellName);

                    Excel.Name obj = (Excel.Name)_cells[cellName];
                    // After writing, the name is removed from _cells, so a second SetCell for the
                    // same name does nothing.
                    obj.RefersToRange.Value = Value;
                    // помечаем поля, которые встречаются несколько раз
                    _cells.Remove(cellName);
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged, so one failing cell does not stop the others.
                _log.Error("Error to insert values in a cell", ex);
            }
        }
        
        public void Save()
        {
			if (_excelBook != null)
				_excelBook.Save();
        }
        
        private void Disjoin()
        {
			// исключаем копии объектов Excel (Excel.Name), созданные .Net runtime
			if (_cells != null)
			{
				// Keys are copied first because changing _cells values while enumerating its Keys
				// would invalidate the enumerator.
				ArrayList arr = new ArrayList();
				foreach (object k in _cells.Keys)
				{
					arr.Add(k);
				}
				foreach (object k in arr)
				{
					Marshal.ReleaseComObject(_cells[k]);
					_cells[k] = null;
				}
			}
			// Excel.WorkbookClass - исключается имеено этот (index 0 - Name)
			if (_excelBook != null)
			{
				// Names are released first, then the workbook, then the application.
				Marshal.ReleaseComObject(_excelBook);
				_excelBook = null;
			}
			// Excel.ApplicationClass - исключается вторым
			if (_excelApp != null)
			{
				Marshal.ReleaseComObject(_excelApp);
				_excelApp = null;
			}
			// запускаем сборщик мусора
			System.GC.Collect(GC.MaxGeneration);
			// Collecting, waiting for finalizers and collecting again lets the runtime finalize
			// any remaining COM wrappers.
			System.GC.WaitForPendingFinalizers();
			System.GC.Collect();
        }

		public void Show()
		{
			// делаем объект видимым
			_excelApp.Visible = true;
			// Show keeps Excel running and visible but drops this object's references to it.
			Disjoin();
		}

		public void Quit()
		{
			try
			{
				if (_excelApp != null)
				{
					// Marking the active workbook as saved lets Quit close Excel without a save
					// prompt; any error during quitting is swallowed.
					if (_excelApp.ActiveWorkbook != null)
						_excelApp.ActiveWorkbook.Saved = true;
					_excelApp.Quit();
					Disjoin();
				}
			}
			catch
			{ }
		}

        protected static ILog _log = LogManager.GetLogger("MSExcelEditor");
    }
}
