using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.IO;
using System.Threading;
using System.Globalization;

using log4net;
using App.Adapters;
using App.Appointments;
using App.Resources;
using Documents;


namespace App.Elements
{
	/// <summary>
	/// Класс работы с документами Microsoft Excel
	/// </summary>
	public class DocumentManager : IStateControl
	{
		protected ExcelApplication Application;
		protected Workbook Document;
		protected System.Collections.Hashtable ItemsByName;
		protected object Missing = System.Reflection.Missing.Value;
		private bool createNew = true;
		protected static ILog Log = LogManager.GetLogger(StringTable.LoggerName());

		#region Свойства
		/// <summary>
		/// Признак создания нового документа на основе сохраненной копии и его отображения
		/// </summary>
		public bool CreateNew
		{
			get { return createNew; }
			set { createNew = value; }
		}
		#endregion

		#region Открытие файлов
		/// <summary>
		/// Открытие документа и сохранение его копии в формате книги Excel
		/// </summary>
		/// <param name="fileName">Имя открываемого файла</param>
		/// <param name="tempPath">Имя сохраняемой копии, если пусто - создается временный файл</param>
		/// <param name="FileTemplateTitle">Имя шаблона</param>
		public void SaveDocument(string fileName, string tempPath, string FileTemplateTitle)
		{
			//Открытие документа
			string fileFullName = Path.GetFullPath(fileName);

			//Создание обьекта приложения
			OpenInner();
			
			//сохранение предыдущей культуры
			CultureInfo cur = Thread.CurrentThread.CurrentCulture;
			//подмена текущей культуры потока на время работы с документом
			Thread.CurrentThread.CurrentCulture = new CultureInfo(StringTable.CultureName());
			try
			{
				//открытие документа
				Document = Application.Workbooks.Open(
					fileFullName, 
					Missing, Missing, Missing, Missing, Missing, Missing, 
					Missing, Missing, Missing, Missing, Missing, Missing
					);
			
				object curDocName = tempPath!=String.Empty ? tempPath : XmlReport.CreateTempPath(StringTable.TempFileName(), StringTable.TempFileName());
				object fileFormat = XlFileFormat.FormatMinus4143Alt;

				//Сохранение документа с изменением его формата
				((Document2)Document).SaveAs(curDocName, fileFormat, 
					Missing, Missing, Missing, 
					Missing, XlSaveAsAccessMode.xlNoChange, Missing, 
					Missing, Missing, Missing
					);
			
				//закрывает документ
				Application.Workbooks.Close();

				//При необходимости создает новый документ на основе сохраненной копии
				if (CreateNew==true)
				{
					// Add with a file path creates an unsaved workbook based on that file rather than
					// opening it, so the copy on disk is no longer needed and can be deleted right
					// below.
					Document = Application.Workbooks.Add(curDocName);
					//удаление временного файла
					if (tempPath==String.Empty)
					{
						File.Delete(curDocName.ToString());
					}

					//загоняет в свойство документа имя его шаблона 
					Application.TemplateVariable.Value=FileTemplateTitle;
					// Marking the new workbook as unsaved makes Excel prompt the user before closing
					// it, so the filled-in data is not silently lost.
					Document.Saved=false;
					Application.Visible=true;
				}
				else
				{
					Clear();
				}
			}
			catch
			{
				Clear();
				throw;
			}
			finally
			{
				// The culture is restored and the application object is released on every path.
				Thread.CurrentThread.CurrentCulture = cur;
				PreClose();
			}
		}
		
		/// <summary>
		/// Создание экземпляра обьекта MS Excel
		/// </summary>
		private void OpenInner()
		{
			try
			{
				// Any failure to create the COM object is reported as Excel not being installed,
				// with the cause kept as the inner exception.
				Application=(ExcelApplication)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid(StringTable.ApplicationClsid())));
			}
			catch (Exception e)
			{
				throw new ApplicationException("Не найден установленный MS Office Excel", e);
			}
		}

		/// <summary>
		/// Открытие документа
		/// </summary>
		/// <param name="tempPath">Имя открываемого документа</param>
		/// <param name="readOnly">Признак открытия только для чтения</param>
		public void OpenDocument(string tempPath, bool readOnly)
		{
			//Создание обьекта приложения при необходимости
			if (Application == null)
			{
				OpenInner();
			}

			//Полный путь файла
			string opentempPath = tempPath;
			
			object readPath = readOnly;
			//Открытие файла
			Document = Application.Workbooks.Open(opentempPath, Missing, readPath, 
				Missing, Missing, Missing, Missing, Missing, Missing, Missing, 
				Missing, Missing, Missing);
		}

		/// <summary>
		/// Копирование нового документа отчета из шаблона и открытие его
		/// </summary>
		/// <param name="fileTemplate">Полное имя файла шаблона</param>
		/// <param name="templateName">Имя самого шаблона</param>
		/// <param name="tempPath">Полное имя создаваемого файла</param>
		public void CopyTemplate(string fileTemplate, string templateName, string tempPath)
		{
			OpenInner();

			//удаление существующего файла, если есть, вообще говоря, необходимо думать
			//над ситуацией, при которой файл открыт пользователем
			string fileNameToCreate=tempPath!=string.Empty ? tempPath : XmlReport.CreateTempPath(StringTable.TempFileName(), StringTable.TempFileName());
			// An existing file is deleted first because File.Copy without overwrite throws when
			// the target exists.
			if (File.Exists(fileNameToCreate))
			{
				File.Delete(fileNameToCreate);
			}
	
			//выполнение копирования файла
			File.Copy(fileTemplate, fileNameToCreate);

			//удаление аттрибута read-only файла если есть
			FileInfo fi = new FileInfo(fileNameToCreate);
			if((fi.Attributes & FileAttributes.ReadOnly)==FileAttributes.ReadOnly)	
			{
				// XOR clears the flag only because the check above proved it is set; without the
				// check, XOR would set it instead.
				fi.Attributes ^= FileAttributes.ReadOnly;
			}

			//собственно открытие скопированного документа
			OpenDocument(fileNameToCreate, false);

			//обработка документа
			Application.TemplateVariable.Value=templateName;
		}
		#endregion

		#region Работа с полями формы

		/// <summary>
		/// Заполняет индекс полей открытого документа по их именам в верхнем регистре
		/// </summary>
		public void LoadItemIndex()
		{
			ItemsByName = new System.Collections.Hashtable();
			Worksheets items = Document.Sheets;
			for (int i = 1; i <= items.Count; i++)
			{
				IWorksheetItem item = items.Item(i, Missing, Missing);
				string itemName = item.Text.ToUpper();
				// Only the first item with a given upper-cased name is kept, so names differing
				// only in case map to one entry.
				if (!ItemsByName.ContainsKey(itemName))
				{
					ItemsByName.Add(itemName, item);
				}
			}
		}

		/// <summary>
		/// Возвращает список кратких имен полей открытого документа
		/// </summary>
		public ArrayList GetItemNames()
		{
			return ListItemNames(false);
		}

		/// <summary>
		/// Возвращает список имен полей открытого документа с префиксом приложения
		/// </summary>
		/// <param name="fullNames">если true - возвращаются полные имена, иначе без префикса</param>
		public ArrayList ListItemNames(bool fullNames)
		{
			ArrayList result = new ArrayList();
			Worksheets items = Document.Sheets;
			for (int i = 1; i <= items.Count; i++)
			{
				IWorksheetItem item = items.Item(i, Missing, Missing);
				string itemName = item.Text;
				string[] parts = itemName.Split(new char[] { '.' });
				// Only names of the form "<AppDirectory>.<name>" are listed; for "X.A.B" the short
				// name is "A", and anything after the second dot is dropped.
				if (parts.Length > 1 && parts[0] == AppSettings2.Instance.AppDirectory())
				{
					string name = fullNames ? itemName : parts[1];
					if (!result.Contains(name))
					{
						result.Add(name);
					}
				}
				// Each item is released here because, unlike LoadItemIndex, this method keeps no
				// reference to it.
				Marshal.ReleaseComObject(item);
			}
			return result;
		}

		/// <summary>
		/// Добавляет в список имена полей из указанного файла, если он существует
		/// </summary>
		/// <param name="fileName">имя файла</param>
		/// <param name="names">пополняемый список имен</param>
		/// <param name="fullNames">признак полных имен</param>
		public void AddItemsFromFile(string fileName, ArrayList names, bool fullNames)
		{
			if (File.Exists(fileName))
			{
				OpenDocument(fileName, true);
				foreach (string name in ListItemNames(fullNames))
				{
					if (!names.Contains(name))
					{
						names.Add(name);
					}
				}
				// The read-only document is closed and all COM objects are released, so the next
				// OpenDocument call creates a new Excel instance.
				Clear();
			}
		}

		/// <summary>
		/// Записывает значение в поле открытого документа
		/// </summary>
		/// <param name="itemName">имя поля</param>
		/// <param name="auxContent">значение поля</param>
		public void SetItemDescription(string itemName, string auxContent)
		{
			try
			{
				if (ItemsByName.ContainsKey(itemName))
				{
					Log.DebugFormat("Current bookmark name - {0}", itemName);
					((IWorksheetItem)ItemsByName[itemName]).Cells.Value = auxContent;
					// Each field is written at most once: the entry is removed after the write, so
					// a repeated name is ignored. Keys are upper case from LoadItemIndex, so
					// itemName must already be upper case to match.
					ItemsByName.Remove(itemName);
				}
			}
			catch (Exception exc)
			{
				Log.Error(StringTable.ItemWriteError(), exc);
			}
		}
		#endregion

		#region Закрытие файла - назначение: сохранить и освободить память
		public void Start()
		{
			if (Document != null)
			{
				// Start only saves the document; it opens nothing and does nothing when no
				// document is loaded.
				Document.Save();
			}
		}

		/// <summary>
		/// Освобождает COM-обьекты полей, документа и приложения
		/// </summary>
		private void PreClose()
		{
			if (ItemsByName != null)
			{
				System.Collections.ArrayList keysForCachRemoval = new ArrayList();
				// Keys are copied into a separate list first because assigning to a Hashtable
				// entry while enumerating its Keys invalidates the enumerator.
				foreach (string keyID in ItemsByName.Keys)
				{
					keysForCachRemoval.Add(keyID);
				}
				foreach (string keyFromCache in keysForCachRemoval)
				{
					if (ItemsByName[keyFromCache] != null)
					{
						Marshal.ReleaseComObject(ItemsByName[keyFromCache]);
					}
					ItemsByName[keyFromCache]=null;
				}
			}
			if (Document != null)
			{
				Marshal.ReleaseComObject(Document);
				Document = null;
			}
			if (Application != null)
			{
				Marshal.ReleaseComObject(Application);
				Application = null;
			}
			// The first full collection plus WaitForPendingFinalizers lets runtime callable
			// wrappers still held elsewhere run their finalizers; the second collection then
			// reclaims what those finalizers freed, so the Excel process can exit.
			GC.Collect(GC.MaxGeneration);
			GC.WaitForPendingFinalizers();
			GC.Collect();
		}

		public void Stop()
		{
			// The application is made visible before its references are released, so the user
			// keeps a running Excel with the document instead of a hidden process.
			Application.Visible=true;
			PreClose();
		}

		public void Clear()
		{
			try
			{
				if (Application != null)
				{
					// Setting Saved to true suppresses the save prompt so Quit does not block on a
					// dialog; with no workbook left open Quit is still called.
					if (Application.ActiveWorkbook != null)
						Application.ActiveWorkbook.Saved = true;
					Application.Quit();
					PreClose();
				}
			}
			catch
			{
			}
		}
		#endregion

	}
}
