using System;

using System.IO;
using System.Text.RegularExpressions;
using System.Collections;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Xml;
using log4net;

using Word = Microsoft.Office.Interop.Word;
using Office = Microsoft.Office.Core;


namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// MS Word описатель шаблона документа
	/// </summary>
	public class MSWordEditor : IDocumentEditor
	{
        /// <summary>
        /// Префикс для поля вставки файла
        /// </summary>
        public const string AppPrefixFile = "ШАБЛОН";
		/// <summary>
		/// Объект Word
		/// </summary>
		protected Word.ApplicationClass _wordApp  = null;
        /// <summary>
        /// Объект реализующий документ
        /// </summary>
        protected Word.Document _wordDoc = null;
        /// <summary>
        /// Журнал
        /// </summary>
        protected static ILog _log = LogManager.GetLogger( "MSWordEditor" );
        /// <summary>
        /// Объект для работы с регулярными выражениями
        /// </summary>
		protected static Regex _regex = new Regex( @"\s+" );
        /// <summary>
        /// Системный объект для случая если какой либо агументов вызывающей функции
        /// отсутствует
        /// </summary>
        protected object MISSING = System.Reflection.Missing.Value;
        /// <summary>
        /// Коллекция полей разделенная по полному имени
        /// </summary>
        protected Hashtable _fields;
        /// <summary>
        /// Список полей для вставки файла
        /// </summary>
        protected ArrayList _fieldsFile;
        /// <summary>
        /// Отображать окно Word или запускать невидимое
        /// </summary>
        private bool _showdocument = true;
        /// <summary>
        /// Состояние атрибута, отфлаживать ли окно
        /// </summary>
        public bool ShowDocument
        {
            get{ return _showdocument; }
            set{_showdocument= value; }
        }
        /// <summary>
        /// Создание нового объекта Word.Application
        /// </summary>
        /// <param name="flgInit"> Начальная инициализация </param>
        private void _CreateWordApp( bool flgInit )
        {
            try
            {
                _log.Debug( "Activating new MS Word instance..." );
                // Every call starts a separate Word process; the previous _wordApp reference is
                // overwritten without being released or quit.
                _wordApp = new Word.ApplicationClass();
                if (flgInit)
                {
                    // Turning off background pagination and screen updates speeds up bulk edits;
                    // _RestoreDocView turns both back on before the document is shown or saved.
                    _wordApp.Options.Pagination    = false;                // Отключаем нумерацию страниц
                    _wordApp.ScreenUpdating        = false;                // Отключаем обновление окна на время подготовки
                }

                _log.Debug( "Activating MS Word instance DONE" );
            }
            catch( Exception e )
            {
                throw new ApplicationException( "Не удалось создать объект Word. Проверьте что Microsoft Word корректно установлен на данной машине.", e );
            }
        }
        /// <summary>
        /// Загрузка шаблона 
        /// <param name="template"> шаблон для загрузки </param>
        /// <param name="freadonly"> Открыть шаблон для чтения только </param>
        /// </summary>
		public void LoadDoc(string template, bool freadonly)
        {
			_log.DebugFormat( "Loading document {0}", template );
            // Word is started lazily, so repeated LoadDoc calls reuse the instance that is already
            // running.
            if( _wordApp == null )
				_CreateWordApp( true );                                                         // MS Word не был еще активизирован
			object varname = template;                                                          // Копируем имя шаблона
            object  ro= freadonly;
			_wordDoc = _wordApp.Documents.Open(ref varname,                                     // FileName
                                               ref MISSING,                                     // ConfirmConversions
                                               ref ro,                                          // ReadOnly
                                               ref MISSING,                                     // AddToRecentFiles
                                               ref MISSING,                                     // PasswordDocument
                                               ref MISSING,                                     // PasswordTemplate
                                               ref MISSING,                                     // Revert
                                               ref MISSING,                                     // WritePasswordDocument
                                               ref MISSING,                                     // WritePasswordTemplate
                                               ref MISSING,                                     // Format
                                               ref MISSING,                                     // Encoding
                                               ref MISSING);                                    // Visible
		}

        /// <summary>
        /// Открытие шаблона с сохранением его в файл для генерации отчета
        /// </summary>
        /// <param name="template"> Шаблон</param>
        /// <param name="content">Файл явл. результатом генерации отчета</param>
        /// <param name="caption">Название создаваемого окна</param>
        /// <param name="dstFileName">Новое сгенерированное имя</param>
        public void OpenDoc(string template, string content, string caption,string dstFileName)
        {
            _log.DebugFormat("Openning of document teplate '{0}' content '{1}'", template, content);
            if (_wordApp == null)
                _CreateWordApp(true);
            // An empty dstFileName means a generated temporary name is used. Any existing file at
            // the target is deleted first, because File.Copy does not overwrite.
            string tmpFile = dstFileName != string.Empty ? dstFileName : Document._GenTmpName("doc", "doc");
            if (File.Exists(tmpFile))
            {
                File.Delete(tmpFile);
            }
            File.Copy(template, tmpFile);
            System.IO.FileInfo fi = new System.IO.FileInfo(tmpFile);
            // A copy of a read-only template keeps the read-only attribute, and Word would then
            // refuse to save the result. Only that flag is toggled off.
            if ((fi.Attributes & System.IO.FileAttributes.ReadOnly) == System.IO.FileAttributes.ReadOnly)
            {
                fi.Attributes ^= System.IO.FileAttributes.ReadOnly;
            }
            LoadDoc(tmpFile, false);
            // The generated content goes into the template's "BODY" bookmark. If the bookmark is
            // missing, nothing is inserted.
            InsertFileContent("BODY", content);

            _wordDoc.ActiveWindow.View.Type = Word.WdViewType.wdNormalView;
            _wordDoc.ActiveWindow.Caption = caption;

            _log.Debug("Document openned OK");
        }
        /// <summary>
        /// Сохранение изменений документа
        /// </summary>
        public void Save()
        {
            if (_wordDoc != null)
            {
                // Restores page layout view, pagination and screen updating before saving, so the
                // saved file opens in the normal view.
                _RestoreDocView();
                _wordDoc.Save();
            }
        }
        /// <summary>
        /// Сохранение в форме html
        /// </summary>
        /// <param name="fname"> Имя файла файла </param>
        public void SaveAsHtml( string fname )
        {
            // The enum is cast to int because SaveAs takes the format as an int and boxes it for
            // the COM call.
            SaveAs( fname, (int)Word.WdSaveFormat.wdFormatHTML );
        }
        /// <summary>
        /// Сохранение документа в заданом формате
        /// </summary>
        /// <param name="fname">Имя файла</param>
        /// <param name="format">Формат</param>
        public void SaveAs(string fname, int format)
        {
            object oFileName    = fname;
            object oFormat      = format;
            // All options are passed explicitly, so Word's own defaults never apply. For example,
            // the file is always added to the recent list and no password is set.
            object oLockComments    = false;
            object oPassword        = "";
            object oAddToRecentFiles    = true;
            object oWritePassword       = "";
            object oReadOnlyRecommended = false;
            object oEmbedTrueTypeFonts  = false;
            object oSaveNativePictureFormat	= false;
            object oSaveFormsData			= false;
            object oSaveAsAOCELetter		= false;

            _wordDoc.SaveAs( ref oFileName,
                ref oFormat, ref oLockComments, ref oPassword,
                ref oAddToRecentFiles, ref oWritePassword,
                ref oReadOnlyRecommended, 
                ref oEmbedTrueTypeFonts, ref oSaveNativePictureFormat,ref oSaveFormsData,
                ref oSaveAsAOCELetter);
        }
        /// <summary>
        /// Открытие шаблона для последующей работы с ним
        /// </summary>
        /// <param name="template"> Имя шаблона </param>
        /// <param name="caption"> Заголовок генерируемого объекта </param>
        public void OpenTemplate(string template,string caption)
        {
            object template_obj = template;
            _CreateWordApp(true);
            // Documents.Add creates a new unsaved document based on the template, so the template
            // file itself is never modified.
            _wordDoc = _wordApp.Documents.Add( ref template_obj, ref MISSING, ref MISSING, ref MISSING );
            _wordDoc.ActiveWindow.View.Type = Word.WdViewType.wdNormalView;
            _wordDoc.ActiveWindow.Caption = caption;
        }

        /// <summary>
        /// Просмотр шаблона
        /// </summary>
        /// <param name="template"> Имя шаблона </param>
        public static void EditTemplate( string template )
        {
            // Основной способ работы с документом
            ProcessStartInfo psi = new ProcessStartInfo( template );
            // Shell execution opens the file in whatever application is associated with its
            // extension, independently of this editor's Word instance.
            psi.UseShellExecute = true;
            Process.Start( psi );
        }
        /// <summary>
        /// Редактирование шаблона
        /// </summary>
        /// <param name="template"> Имя шаблона </param>
        /// <param name="onsave"> Событие сохранения (для редактирования шаблонов) </param>
        public void EditTemplateHooked( string template, Word.ApplicationEvents2_DocumentBeforeSaveEventHandler onsave )
        {
            object template_obj = template; // Копируем имя шаблона
            // No init flags are set here because the user edits interactively, so screen updating
            // must stay on.
            _CreateWordApp(false);
            _wordDoc = _wordApp.Documents.Open(ref template_obj, // FileName
                ref MISSING, //ConfirmConversions
                ref MISSING, // ReadOnly
                ref MISSING, // AddToRecentFiles
                ref MISSING, // PasswordDocument
                ref MISSING, // PasswordTemplate
                ref MISSING, // Revert
                ref MISSING, // WritePasswordDocument
                ref MISSING, // WritePasswordTemplate
                ref MISSING, // Format
                ref MISSING, // Encoding
                ref MISSING);// Visible

            // The handler is attached to the whole Word application, so it fires for saves of any
            // document open in that instance.
            if (onsave != null)
                _wordApp.DocumentBeforeSave  += onsave;

            _wordDoc.ActiveWindow.View.Type  = Word.WdViewType.wdPrintView;
            _wordApp.Visible = true;
            _wordApp.Activate();
        }
        /// <summary>
        /// Открытие HTML-шаблона с последующей генерацией данных
        /// </summary>
        /// <param name="tmpFileName">Временное имя HTML-файла явл. результатом генерации</param>
        /// <param name="dstFileName">Новое имя сгенерированное</param>
        /// <param name="caption">Название создаваемого окна</param>
        public void OpenHtml(string tmpFileName, string dstFileName,string caption)
        {
            // Passed as SaveChanges=false when closing the HTML source. The name does not match
            // its use.
            object template_obj                 = false;
            object fn                           = Path.GetFullPath( tmpFileName ); 
            _CreateWordApp( false );
            _wordDoc                            = _wordApp.Documents.Open( ref fn, ref MISSING, ref MISSING,
                                                 ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, 
                                                 ref MISSING, ref MISSING, ref MISSING, ref MISSING );

            object newTemlate                   = dstFileName != string.Empty ? dstFileName : Document._GenTmpName( "doc", "doc" );
            object format                       = Word.WdSaveFormat.wdFormatDocument;
            object ro                           = false;

            // The HTML is converted to .doc first, so the displayed document is a Word file rather
            // than the HTML source.
            _wordDoc.SaveAs(ref newTemlate, ref format, ref MISSING, ref MISSING,
                                            ref MISSING, ref MISSING, ref MISSING,
                                            ref MISSING, ref MISSING, ref MISSING,ref MISSING );

            _wordDoc.Close( ref template_obj, ref MISSING, ref MISSING );
            

            if (this.ShowDocument)
            {
                // A named destination is reopened as the real file, and Saved=true suppresses the
                // save prompt. A temporary destination is only used as a template for a new
                // document, which leaves the temp file free to delete below.
                if(dstFileName != string.Empty)
                    _wordDoc = _wordApp.Documents.Open( ref newTemlate, ref MISSING, ref ro,
                    ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, 
                    ref MISSING, ref MISSING, ref MISSING, ref MISSING );
                else
                    _wordDoc = _wordApp.Documents.Add( ref newTemlate, ref MISSING, ref MISSING, ref MISSING );

                _wordDoc.ActiveWindow.Caption= caption;
                _wordDoc.Saved = dstFileName != string.Empty;
                _wordApp.Visible = true;
                _wordApp.Activate();
            }
            else
            {
                // When the document is not shown, Word is closed without saving. The converted
                // file is already on disk.
                Quit();
            }

            // This releases only the COM references. A visible Word keeps running for the user.
            Disjoin();

            try
            {
                if (dstFileName == string.Empty)
                {
                    // Deleting the temporary file is best effort. A failure is only logged, so a
                    // leftover file never aborts the report.
                    File.Delete( newTemlate.ToString() );             // Удаляем временный файл
                }
            }
            catch (Exception e)
            {
                _log.Debug("Ошибка при удалении временного файла", e);
            }
        }
        /// <summary>
        /// Освобождения объекта Word
        /// </summary>
        public void Disjoin()
        {
           DisjoinDoc();        // Освобождаем ссылку на документ
           DisjoinApp();        // Освобождаем ссылку на объект Word
        }
        /// <summary>
        /// Освобождения шаблона для объекта Word
        /// </summary>
        /// <remarks>Нужно для открытия сохранения на диск</remarks>

        private void DisjoinDoc()
        {
            if (_wordDoc != null)
            {
                // Dropping the RCW lets Word release the document even while this object is still
                // alive.
                Marshal.ReleaseComObject(_wordDoc);
                _wordDoc = null;
            }
        }
        /// <summary>
        /// Освобождения объекта Word
        /// </summary>
        private void DisjoinApp()
        {
            if (_wordApp != null)
            {
                Marshal.ReleaseComObject(_wordApp);
                _wordApp = null;
            }
        }
        /// <summary>
        /// Закрытие открытого документа и освобождение из памяти
        /// </summary>
        internal void CloseDocAndDisjoin()
        {
            if (_wordDoc != null)
            {
                // new Boolean() is false, so the document closes without saving changes.
                object  dosave = new Boolean();
                _wordDoc.Close(ref dosave, ref MISSING, ref MISSING);

                Marshal.ReleaseComObject(_wordDoc);
                _wordDoc = null;
            }
        }
        /// <summary>
        /// Восстановление исходного вида окна для MS Word
        /// </summary>
        private void _RestoreDocView()
        {
            _wordDoc.ActiveWindow.View.Type     = Word.WdViewType.wdPrintView;     // Ставим режим разметки страницы
            _wordApp.Options.Pagination         = true;                            // Включаем нумерацию страниц
            _wordApp.ScreenUpdating             = true;                            // Включаем обновление окна
    }
        /// <summary>
        /// Показать объект Word
        /// </summary>
        public void Show()
        {
            _RestoreDocView();
            _wordApp.Visible = true;
            _wordApp.Activate();
            Disjoin();
        }
        /// <summary>
        /// Закрыть объект Word
        /// </summary>
        public void Quit()
        {
            try
            {
                if (_wordApp != null)
                {
                    object ps = false;
                    // Quits with SaveChanges=false. Any exception, for example when Word was
                    // already closed by the user, is swallowed and logged.
                    _wordApp.Quit(ref ps, ref MISSING, ref MISSING);
                    Disjoin();
                }
            }
            catch (Exception e)
            {
                _log.Debug("Ошибка при закрытии объекта Word.Application", e);
            }
        }
        /// <summary>
        /// Замена выражения fieldName на Value
        /// </summary>
        /// <param name="fieldName">что</param>
        /// <param name="Value">на что</param>
        public void ReplaceField( string fieldName, string Value )
        {
            // Ищим текст 
            Word.Find Find = _wordApp.Selection.Find; 
            Find.ClearFormatting();
            Find.Replacement.ClearFormatting();

            Find.Text = fieldName; 
            Find.Replacement.Text = Value;
            Find.Forward = true; 
            Find.Wrap = Word.WdFindWrap.wdFindStop; 
            Find.Format = false;
            Find.MatchCase = true; 
            // MatchWholeWord with MatchCase means a field token is replaced only as a separate
            // word with the exact same case.
            Find.MatchWholeWord = true;
            Find.MatchWildcards = false; 
            Find.MatchSoundsLike = false;
            Find.MatchAllWordForms = false; 

            object replace = Word.WdReplace.wdReplaceAll;
            Find.Execute(ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref replace, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING); 
        }
        /// <summary>
        /// Returns whether Value occurs anywhere in the document. The search wraps and ignores
        /// case, and on success the selection moves to the match.
        /// </summary>
        public bool FindText( string Value )
        {
            // Ищим текст 
            Word.Find Find          = _wordApp.Selection.Find;
            Find.ClearFormatting();

            Find.Text               = Value;
            Find.Replacement.Text   = "";
            Find.Forward            = true;
            Find.Wrap               = Word.WdFindWrap.wdFindContinue;
            Find.Format             = false;
            Find.MatchCase          = false;
            Find.MatchWholeWord     = true;
            Find.MatchWildcards     = false;
            Find.MatchSoundsLike    = false;
            Find.MatchAllWordForms  = false;

            if (Find.Execute( ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING ))
                return true;
            else
                return false;
        }
        /// <summary>
        /// Заменить поля Bookmarks на их значение (отключено)
        /// </summary>
        public void HideFields()
        {
        }

        /// <summary>
        /// Установка значения для поля
        /// </summary>
        /// <param name="fieldName"> Поле</param>
        /// <param name="Value"> Значение</param>
        public void SetBookmarkedField( object fieldName,string Value)
        {
            // A missing bookmark is silently skipped. Setting Range.Text replaces the bookmark's
            // contents and may remove the bookmark itself.
            if( _wordDoc.Bookmarks.Exists( fieldName.ToString() ) )
                _wordDoc.Bookmarks.Item( ref fieldName ).Range.Text = Value;
        }
        /// <summary>
        /// Установка значения для поля
        /// </summary>
        /// <param name="fieldName"> Поле</param>
        /// <param name="Value"> Значение</param>
        public void SetField(string fieldName, string Value)
        {
            _log.DebugFormat("Request for replacing field {0}", fieldName);
            // IndexFields must have run first, because _fields is null until then. Names are
            // stored uppercased, so fieldName must be given in upper case.
            if( _fields.ContainsKey( fieldName ) )
            {
                ArrayList lst = new ArrayList();
                ArrayList ctrls = (ArrayList)_fields[fieldName];
                foreach( Word.Field ctrl in ctrls )
                {
                    try
                    {
                        if( ctrl != null)
                        {
                            _log.DebugFormat("\t\\_replacing field {0} in word mergfield {1}", fieldName, ctrl.Code.Text.Trim());
                            // Unlink turns the field into plain text, so the value stays fixed and
                            // a later field update cannot restore the merge code.
                            ctrl.Result.Text = Value;
                            ctrl.ShowCodes = false;
                            ctrl.Unlink();
                            lst.Add( ctrl );
                        }
                    }
                    catch(Exception e)
                    {
                        _log.Error( string.Format("Error replacing field '{0}'", fieldName), e );
                    }
                }
                // Replaced fields are removed after the loop because the list cannot change while
                // it is enumerated. Failed fields stay in the list and can be retried.
                foreach( Word.Field ctrl in lst )
                    ((ArrayList)_fields[fieldName]).Remove( ctrl );
            }
        }
        /// <summary>
        /// Получение имени поля
        /// </summary>
        /// <param name="fld"> Поле word</param>
        /// <returns> Имя поля</returns>
        public static string GetFieldName( Word.Field fld )
        {
            // The field code is split on whitespace. For example, "MERGEFIELD A.B \* MERGEFORMAT"
            // gives ["MERGEFIELD","A.B","\*","MERGEFORMAT"], and the name is the second token. A
            // code with only two tokens yields an empty name.
            string[] s = _regex.Split(fld.Code.Text.Trim());
            if( s.Length > 2 )
                return s[1].ToUpper();
            else
                return string.Empty;
        }
        /// <summary>
        /// Получение значения поля
        /// </summary>
        /// <param name="fld"> Поле word</param>
        /// <returns> Значение поля</returns>
        public static string GetFieldValue( Word.Field fld )
        {
            // The value is the third token and needs at least four tokens. For example,
            // "MERGEFIELD ШАБЛОН f.htm \*" gives "F.HTM". The result is uppercased.
            string[] s = _regex.Split(fld.Code.Text.Trim());
            if( s.Length > 3 )
                return s[2].ToUpper();
            else
                return string.Empty;
        }
        /// <summary>
        /// Индексация всех полей в коллекции и разделение их по имени
        /// </summary>
        public void IndexFields()
        {
            _log.Debug("Starting of word fields indexation...");

            // Both indexes are rebuilt from scratch on each call. File-insert fields, named
            // AppPrefixFile, are kept apart from ordinary fields, which are grouped by name
            // because a name may occur several times.
            _fields = new Hashtable();
            _fieldsFile = new ArrayList();

            foreach (Word.Field fld in _wordDoc.Fields)
            {
                if (fld.Type == Word.WdFieldType.wdFieldMergeField)
                {
                    string shortName = GetFieldName(fld);
                    if (shortName != string.Empty)
                    {
                        if (shortName == AppPrefixFile)
                        {
                            _fieldsFile.Add(fld);
                        }
                        else
                        {
                            if (!_fields.ContainsKey(shortName))
                                _fields.Add(shortName, new ArrayList());
                            ((ArrayList)_fields[shortName]).Add(fld);
                        }
                    }
                }
            }
            if (_log.IsDebugEnabled)
            {
                _log.Debug("");
                foreach (string key in _fields.Keys)
                {
                    _log.DebugFormat("-- List fields for key '{0}'", key);
                    ArrayList ctrls = (ArrayList) _fields[key];
                    foreach (Word.Field fld in ctrls)
                        _log.DebugFormat("    - Field '{0}'", fld.Code.Text.Trim());
                }

                _log.DebugFormat("-- List fields for files");
                foreach (Word.Field fld in _fieldsFile)
                    _log.DebugFormat("    - Field '{0}'", fld.Code.Text.Trim());

                _log.Debug("");
            }
        }
        /// <summary>
        /// Сканирование имен полей
        /// </summary>
        public ArrayList ScanFields()
        {
            return ScanFields(false);
        }
        /// <summary>
        /// Сканирование имен полей с возможностю получения полного имени поля
        /// </summary>
        /// <param name="all">Получить все префиксы</param>
        public ArrayList ScanFields(bool all)
        {
            ArrayList flds = new ArrayList();
            foreach (Word.Field fld in _wordDoc.Fields)
            {
                if (fld.Type == Word.WdFieldType.wdFieldMergeField)
                {
                    string[] words = _regex.Split(fld.Code.Text.Trim());
                    if (words.Length > 2)
                    {
                        string prefix = words[1].ToUpper();
                        string[] names = prefix.Split(new char[] { '.' });
                        // Only dotted names whose first part equals the configured application
                        // prefix are collected. Without "all", only the part after the first dot
                        // is returned.
                        if ((names.Length > 1) && (names[0] == Config.TheInstance.AppPrefix))
                        {
                            string name = all ? prefix : names[1];
                            if (!flds.Contains(name))
                            {
                                flds.Add(name);
                            }
                        }
                        // Пробуем определить наличие специальных полей
                        if (prefix.Equals(MSWordEditor.AppPrefixFile))
                        {
                            // This assumes a third token exists. With exactly three tokens it is
                            // the trailing switch or the field's argument.
                            string name = prefix + ":" + words[2].ToUpper();
                            if (!flds.Contains(name))
                            {
                                flds.Add(name);
                            }
                        }
                    }
                }
            }
            return flds;
        }
        /// <summary>
        /// Скангирование имен полей для определенного файла
        /// </summary>
        /// <param name="fname">Имя файла</param>
        /// <param name="keys">Набор полей в котрое происходит добавление</param>
        /// <param name="all">Получить все префиксы</param>
        public void ScanFields(string fname,ArrayList keys, bool all)
        {
            if( File.Exists(fname) )
            {
                LoadDoc( fname, true );
                foreach( string key in ScanFields( all ) )
                    if( !keys.Contains( key ) )
                        keys.Add( key );
                // Closing also releases the document, but Word itself stays running for later
                // scans.
                CloseDocAndDisjoin();
            }
        }
        /// <summary>
        /// Вставка файла внутрь формы (вместо поля M кидаем закладку BODY
        /// и вставляем внутрь этой закладки файл
        /// </summary>
        /// <param name="fieldName">Имя закладки </param>
        /// <param name="fileName">Имя военного файла </param>
        public void InsertFileContent( object fieldName ,string fileName )
        {
            if( _wordDoc.Bookmarks.Exists( fieldName.ToString() ) )
            {
                _log.DebugFormat("Starting of insertion in filed {0} file {1}", fieldName, fileName);
                // The file contents replace the bookmark range. A missing file clears the range
                // instead of throwing.
                Word.Range range = _wordDoc.Bookmarks.Item( ref fieldName ).Range;

                object confirmConversion = false;

                if (File.Exists(fileName) )
                    range.InsertFile(fileName, ref MISSING, ref confirmConversion, ref MISSING, ref MISSING);
                else
                    range.Text = string.Empty;

                _log.Debug("Insertion completed OK");
            }
        }
        /// <summary>
        /// Вставка фала во body
        /// </summary>
        /// <param name="fld">Поле word</param>
        /// <param name="fileName"> имя вставляемого файла</param>
        public void InsertFileContent( Word.Field fld, string fileName )
        {
            // Start of the field code minus one is the position of the field's opening brace, so
            // the file is inserted just before the field.
            object start = fld.Code.Start - 1;
            object range1 = _wordDoc.Range(ref start, ref start);
            // "FILE" is overwritten on every call, so each insertion moves the same bookmark.
            _wordDoc.Bookmarks.Add("FILE", ref range1);
            InsertFileContent( "FILE", fileName);
        }
        /// <summary>
        /// Заполнить простую таблицу
        /// </summary>
        /// <param name="controller"> Контроллер отчета</param>
        /// <param name="fieldName">Имя поля</param>
        /// <param name="elem">Элемент</param>
        internal void FillSimpleTable(IGenerationController controller, object fieldName, IElement elem )
        {

            if (!_wordDoc.Bookmarks.Exists(fieldName.ToString()))
                return;

            Word.Range rangeMain = _wordDoc.Bookmarks.Item(ref fieldName).Range;
            // The bookmark must cover a table whose first row holds the column placeholder names,
            // such as "[ROW_NAME]" in upper case.
            if( rangeMain.Rows.Count > 0 && elem.HasChildElements())
            {
                Word.Row rowTpl = rangeMain.Rows.Item( 1 );
                // Cell ends are "\r\a" in Word range text. Removing \a and splitting on \r gives
                // one name per cell, in order.
                string[] arNames = rangeMain.Text.Replace("\u0007", "").Split( '\r' );

                int nRng = rowTpl.Cells.Count;
                foreach( IElement ae in elem.GetChildElements() )
                {
                    // One new row is added per child element. Cells are filled where the
                    // placeholder "[element_attribute]", uppercased, matches the column's header
                    // name.
                    Word.Row rowNew = rangeMain.Rows.Add( ref MISSING );
                    foreach (IAttribute a in ae.GetAttributes())
                    {
                        string name = "[" + ae.Name + "_" + a.Name + "]";
                        for( int i = 0; i < nRng; ++i )
                            if( arNames[i] == name.ToUpper() )
                                rowNew.Cells.Item( 1 + i ).Range.Text = a.Value.ToString();
                    }
                    // Returning on interrupt skips deleting the template row, so the placeholder
                    // row remains in the partial output.
                    if (controller.IsInterrupted())
                            return;
                }
                // The placeholder row is deleted last because it is also the header that supplies
                // the column names.
                rowTpl.Delete();
            }
        }
        /// <summary>
        /// Вставка файлов в форму отчетов
        /// </summary>
        /// <param name="xmldom">Объект - генерированный файл</param>
        public void InsertFiles(XmlDocument xmldom)
        {
            _log.Debug("Starting of file substitution...");

            foreach (Word.Field fld in _fieldsFile)
            {
                try
                {
                    string tpl = Config.TheInstance.TplDir + GetFieldValue(fld);
                    _log.DebugFormat("Inserting file {0}...", tpl);
                    if (!File.Exists(tpl))
                    {
                        // A missing template file skips only this field; the remaining file fields
                        // are still processed. The finally block still deletes the current field.
                        continue;
                    }
                    string tempTemplate = Document._GenTmpName("html", "html");
                    ReportLib.Document.GenerateHTML(tempTemplate, tpl, xmldom);
                    InsertFileContent(fld, tempTemplate);

                    _log.DebugFormat("Inserting of file {0} DONE", tpl);
                }
                catch (Exception e)
                {
                    _log.Error("Error insert file", e);
                }
                finally
                {
                    int fldcs = fld.Code.Start;
                    fld.Delete();                       // Удаляем адрес LINKTEXT или пробел перед BODY
                    // After the field is deleted, the two characters just before its old code
                    // start are also cleared.
                    object fldstart = fldcs - 2;        // Удаляем пробел после поля BODY
                    object fldfinish = fldcs;
                    _wordDoc.Range(ref fldstart, ref fldfinish).Text = "";
                }
            }
        }
	}
}
