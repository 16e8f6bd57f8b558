/*
 * Fills Word report templates through COM interop. It starts a Word instance, opens a template or
 * a copy of one, and indexes its merge fields by the name in each field code. It then replaces
 * those fields with text, pictures, HTML tables, Word tables built from a DataTable, or the
 * content of inserted files. IndexFields must run before SetField and InsertFiles, because both
 * read the _fields and _fieldsFile lists it builds; the Scan methods instead collect field names
 * from template files. All instance methods share _wordApp and _wordDoc. Disjoin only drops those
 * COM references, while Quit first asks Word to exit.
 */
namespace OBVEVO.Reports.CS.ReportLib
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Drawing;
    using System.IO;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Xml;
    using log4net;
    using Wrd = global::Microsoft.Office.Interop.Word;

    /// <summary>
    /// Keeps one Word application and one current document in fields. Each opening method replaces
    /// _wordDoc, and OpenTemplate, EditTemplateHooked and OpenHtml always start a new Word
    /// instance.
    /// </summary>
    public class MSWordEditor : IDocumentEditor
    {
        /// <summary>
        /// Merge field name that marks a file-insertion field. IndexFields puts such fields into
        /// _fieldsFile, InsertFiles replaces them with HTML generated from the file named by the
        /// third token of the field code, and ScanFields reports them as this name, a colon and
        /// that token.
        /// </summary>
        public const string AppPrefixFile = "ШАБЛОН";
        /// <summary>
        /// Middle part of a three-part merge field name that marks a custom parameter.
        /// GetCustomParamType returns the third part when the middle part equals this value.
        /// </summary>
        public const string AppPrefixParam = "ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР";

        protected Wrd.Application _wordApp;
        protected Wrd.Document _wordDoc;
        /// <summary>
        /// Maps an uppercased merge field name, or a custom parameter's full name, to an ArrayList
        /// of Wrd.Field. Several fields with one name share a list, so SetField fills every
        /// occurrence, and it removes each field it has replaced.
        /// </summary>
        protected Hashtable _fields;
        /// <summary>
        /// File-insertion merge fields in the order Word enumerates them; InsertFiles consumes
        /// them.
        /// </summary>
        protected ArrayList _fieldsFile;

        /// <summary>
        /// Only OpenHtml reads this flag; it is true until set otherwise.
        /// </summary>
        public bool ShowDocument
        {
            get { return _showdocument; }
            set { _showdocument = value; }
        }

        /// <summary>
        /// When flgInit is true, pagination and screen updating are switched off for bulk editing,
        /// and _RestoreDocView switches them back on before a save or show. Callers that hand Word
        /// to the user pass false. Any failure is rethrown as an ApplicationException that keeps
        /// the original as its inner exception.
        /// </summary>
        private void _CreateWordApp(bool flgInit)
        {
            try
            {
                _log.Debug("Activating new MS Word instance...");
                // CreateObject starts a new Word instance each time rather than attaching to a
                // running one.
                _wordApp = (Wrd.Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");
                if (flgInit)
                {
                    _wordApp.Options.Pagination = false;
                    _wordApp.ScreenUpdating = false;
                }
                _log.Debug("Activating MS Word instance DONE");
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    "Не удалось создать объект Word. Проверьте что Microsoft Word корректно установлен на данной машине.", ex);
            }
        }

        /// <summary>
        /// Reuses the current Word instance and creates one with the editing flags only when none
        /// exists. The remaining positional Open arguments are MISSING, so Word applies its
        /// defaults.
        /// </summary>
        public void LoadDoc(string template, bool freadonly)
        {
            _log.DebugFormat("Loading document {0}", template);
            if (_wordApp == null)
                _CreateWordApp(true);

            object filename = template;
            object readOnly = freadonly;
            _wordDoc = _wordApp.Documents.Open(ref filename, ref MISSING, ref readOnly, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING);
        }

        /// <summary>
        /// Works on a copy, so the template file itself is never modified. If dstFileName is empty
        /// a generated temporary name is used. The content file goes into the bookmark named BODY:
        /// nothing happens without that bookmark, and the bookmark text is cleared when the content
        /// file does not exist.
        /// </summary>
        public void OpenDoc(string template, string content, string caption, string dstFileName)
        {
            _log.DebugFormat("Openning of document teplate '{0}' content '{1}'", template, content);
            if (_wordApp == null)
                _CreateWordApp(true);

            string dstname = dstFileName != string.Empty ? dstFileName : Document._GenTmpName("doc", "doc");
            // File.Copy without the overwrite flag throws when the target exists, so an earlier
            // file at that path is deleted first.
            if (File.Exists(dstname))
                File.Delete(dstname);
            File.Copy(template, dstname);

            FileInfo dstinfo = new FileInfo(dstname);
            // The XOR runs only when the bit is set, so it always clears ReadOnly; Word can then
            // open the copy writable and Save can write it.
            if ((dstinfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                dstinfo.Attributes ^= FileAttributes.ReadOnly;

            LoadDoc(dstname, false);
            InsertFileContent("BODY", content);
            // Normal view matches the pagination that _CreateWordApp turned off; Save and Show
            // switch back to print view.
            _wordDoc.ActiveWindow.View.Type = Wrd.WdViewType.wdNormalView;
            _wordDoc.ActiveWindow.Caption = caption;
            _log.Debug("Document openned OK");
        }

        /// <summary>
        /// Does nothing when no document is loaded. Otherwise it restores print view, pagination
        /// and screen updating before saving, which needs _wordApp to be set as well.
        /// </summary>
        public void Save()
        {
            if (_wordDoc != null)
            {
                _RestoreDocView();
                _wordDoc.Save();
            }
        }

        public void SaveAsHtml(string fname)
        {
            // Сохраняет в формат html.
            SaveAs(fname, (int)Wrd.WdSaveFormat.wdFormatHTML);
        }

        /// <summary>
        /// format is a WdSaveFormat value passed as an int.
        /// </summary>
        public void SaveAs(string fname, int format)
        {
            object fileName = fname;
            object fm = format;
            // Word's SaveAs takes these positionally after the file name and format: LockComments,
            // Password, AddToRecentFiles, WritePassword, ReadOnlyRecommended, EmbedTrueTypeFonts,
            // SaveNativePictureFormat, SaveFormsData, SaveAsAOCELetter. By position the file gets
            // unlocked comments, empty passwords, a recent-files entry and the last five options
            // off.
            object phwndTransform = false;
            object missing = "";
            object lockComments = true;
            object missing1 = "";
            object missing2 = false;
            object missing3 = false;
            object missing4 = false;
            object missing5 = false;
            object missing6 = false;
            _wordDoc.SaveAs(ref fileName, ref fm, ref phwndTransform, ref missing, ref lockComments,
                ref missing1, ref missing2, ref missing3, ref missing4, ref missing5, ref missing6);
        }

        /// <summary>
        /// Documents.Add creates a new untitled document based on the template rather than opening
        /// the template, so saving never overwrites it.
        /// </summary>
        public void OpenTemplate(string template, string caption)
        {
            object file = template;
            _CreateWordApp(true);
            _wordDoc = _wordApp.Documents.Add(ref file, ref MISSING, ref MISSING, ref MISSING);
            _wordDoc.ActiveWindow.View.Type = Wrd.WdViewType.wdNormalView;
            _wordDoc.ActiveWindow.Caption = caption;
        }

        /// <summary>
        /// Opens the file with whatever the shell associates with it; no Word reference is kept, so
        /// this is static and needs no instance state.
        /// </summary>
        public static void EditTemplate(string template)
        {
            ProcessStartInfo info = new ProcessStartInfo(template);
            info.UseShellExecute = true;
            Process.Start(info);
        }

        /// <summary>
        /// Opens the template file itself, not a copy, in a new visible Word instance and uses
        /// print view because pagination was left on. The handler is attached to the application's
        /// DocumentBeforeSave event, so it fires for any document saved in that Word instance.
        /// </summary>
        public void EditTemplateHooked(string template, Wrd.ApplicationEvents2_DocumentBeforeSaveEventHandler onsave)
        {
            object file = template;
            _CreateWordApp(false);
            _wordDoc = _wordApp.Documents.Open(ref file, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING);
            if (onsave != null)
            {
                ((Wrd.ApplicationEvents2_Event)_wordApp).DocumentBeforeSave += onsave;
            }
            _wordDoc.ActiveWindow.View.Type = Wrd.WdViewType.wdPrintView;
            _wordApp.Visible = true;
            _wordApp.Activate();
        }

        /// <summary>
        /// Converts an HTML file to a Word document. It opens the HTML, saves it in Word format to
        /// dstFileName or a temporary name, closes it, and then either shows the result to the user
        /// or quits Word. In both cases the editor releases its COM references at the end.
        /// </summary>
        public void OpenHtml(string tmpFileName, string dstFileName, string caption)
        {
            object doNotSave = false;
            string buffer = Path.GetFullPath(tmpFileName);
            object file = buffer;
            _CreateWordApp(false);
            _wordDoc = _wordApp.Documents.Open(ref file, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING);
            object fName = dstFileName != string.Empty ? dstFileName : Document._GenTmpName("doc", "doc");
            // 0 is wdFormatDocument, the native Word document format.
            object ftype = 0;
            object oReadOnly = false;
            _wordDoc.SaveAs(ref fName, ref ftype, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING);
            _wordDoc.Close(ref doNotSave, ref MISSING, ref MISSING);
            if (ShowDocument)
            {
                // A named destination is reopened writable. Without one, Documents.Add makes an
                // untitled copy of the temporary file, so that file can be deleted below and the
                // user must pick a name when saving.
                if (dstFileName != string.Empty)
                {
                    _wordDoc = _wordApp.Documents.Open(ref fName, ref MISSING, ref oReadOnly, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                        ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING);
                }
                else
                {
                    _wordDoc = _wordApp.Documents.Add(ref fName);
                }
                _wordDoc.ActiveWindow.Caption = caption;
                // Marked saved only for a named destination, so closing it does not prompt; the
                // untitled copy stays marked unsaved and Word prompts.
                _wordDoc.Saved = (dstFileName != string.Empty);
                _wordApp.Visible = true;
                _wordApp.Activate();
            }
            else
            {
                Quit();
            }
            // Word stays open for the user after this; only this editor's references are dropped.
            Disjoin();
            try
            {
                // Only the generated temporary file is removed. A failure is logged at debug level
                // and otherwise ignored.
                if (dstFileName == string.Empty)
                {
                    File.Delete(fName.ToString());
                }
            }
            catch (Exception ex)
            {
                _log.Debug("Ошибка при удалении временного файла", ex);
            }
        }

        /// <summary>
        /// The document is released before the application. Afterwards both fields are null, so the
        /// next LoadDoc starts a new Word instance and methods that use _wordDoc need a fresh open.
        /// </summary>
        public void Disjoin()
        {
            DisjoinDoc();
            DisjoinApp();
        }

        private void DisjoinDoc()
        {
            if (_wordDoc != null)
            {
                // ReleaseComObject decrements the runtime callable wrapper's reference count; the
                // guard skips objects that are not COM wrappers.
                if (Marshal.IsComObject(_wordDoc)) Marshal.ReleaseComObject(_wordDoc);
                _wordDoc = null;
            }
        }

        private void DisjoinApp()
        {
            if (_wordApp != null)
            {
                if (Marshal.IsComObject(_wordApp)) Marshal.ReleaseComObject(_wordApp);
                _wordApp = null;
            }
        }

        /// <summary>
        /// Closes and releases only the document and keeps _wordApp, so the Scan methods reuse one
        /// Word instance across several template files.
        /// </summary>
        internal void CloseDocAndDisjoin()
        {
            if (_wordDoc != null)
            {
                _wordDoc.Close(Type.Missing, Type.Missing, Type.Missing);
                if (Marshal.IsComObject(_wordDoc)) Marshal.ReleaseComObject(_wordDoc);
                _wordDoc = null;
            }
        }

        /// <summary>
        /// Reverses what _CreateWordApp(true) turned off and needs both _wordDoc and _wordApp to be
        /// set.
        /// </summary>
        private void _RestoreDocView()
        {
            _wordDoc.ActiveWindow.View.Type = Wrd.WdViewType.wdPrintView;
            _wordApp.Options.Pagination = true;
            _wordApp.ScreenUpdating = true;
        }

        /// <summary>
        /// Makes Word visible to the user and then drops the references, so after Show this editor
        /// no longer controls that document.
        /// </summary>
        public void Show()
        {
            _RestoreDocView();
            _wordApp.Visible = true;
            _wordApp.Activate();
            Disjoin();
        }

        /// <summary>
        /// Passes false as SaveChanges, so unsaved changes are discarded. Exceptions are logged at
        /// debug level and not rethrown, and the method does nothing when no application is held.
        /// </summary>
        public void Quit()
        {
            try
            {
                if (_wordApp != null)
                {
                    object din = false;
                    _wordApp.Quit(ref din, ref MISSING, ref MISSING);
                    Disjoin();
                }
            }
            catch (Exception ex)
            {
                _log.Debug("Ошибка при закрытии объекта Word.Application", ex);
            }
        }

        /// <summary>
        /// A plain text find-and-replace on literal placeholder text, case sensitive and whole word
        /// only, rather than on merge fields. With wdFindStop the replace-all runs forward from the
        /// current selection and does not wrap to the start of the document.
        /// </summary>
        public void ReplaceField(string fieldName, string Value)
        {
            Wrd.Find find = _wordApp.Selection.Find;
            find.ClearFormatting();
            find.Replacement.ClearFormatting();
            find.Text = fieldName;
            find.Replacement.Text = Value;
            find.Forward = true;
            find.Wrap = Wrd.WdFindWrap.wdFindStop;
            find.Format = false;
            find.MatchCase = true;
            find.MatchWholeWord = true;
            find.MatchWildcards = false;
            find.MatchSoundsLike = false;
            find.MatchAllWordForms = false;
            object replaceall = Wrd.WdReplace.wdReplaceAll;
            // The eleventh positional argument of Find.Execute is Replace, which selects
            // replace-all here.
            find.Execute(ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref replaceall, ref MISSING, ref MISSING, ref MISSING, ref MISSING);
        }

        /// <summary>
        /// A case-insensitive whole-word search that wraps around the document. On a match Word
        /// moves the selection to the found text, so a later ReplaceField call starts from there.
        /// </summary>
        public bool FindText(string Value)
        {
            Wrd.Find find = _wordApp.Selection.Find;
            find.ClearFormatting();
            find.Text = Value;
            find.Replacement.Text = "";
            find.Forward = true;
            find.Wrap = Wrd.WdFindWrap.wdFindContinue;
            find.Format = false;
            find.MatchCase = false;
            find.MatchWholeWord = true;
            find.MatchWildcards = false;
            find.MatchSoundsLike = false;
            find.MatchAllWordForms = false;
            if (find.Execute(ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING,
                ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public void HideFields()
        {
        }

        /// <summary>
        /// Does nothing when no bookmark has that name; fieldName is an object because
        /// Bookmarks.Item takes its index by ref.
        /// </summary>
        public void SetBookmarkedField(object fieldName, string Value)
        {
            if (_wordDoc.Bookmarks.Exists(fieldName.ToString()))
                _wordDoc.Bookmarks.Item(ref fieldName).Range.Text = Value;
        }

        /// <summary>
        /// Replaces every field indexed under fieldName; the lookup is case sensitive and
        /// IndexFields stores uppercased keys. The value's runtime type picks the branch: Bitmap,
        /// HtmlTable, TempHtmlData or DataTable. For other values, two branches are picked by the
        /// placeholder text the field currently shows; anything else becomes Value.ToString().
        /// Unknown names do nothing. A field that throws stays in the list, so a later call with
        /// the same name tries it again.
        /// </summary>
        public void SetField(string fieldName, Object Value)
        {
            _log.DebugFormat("Request for replacing field {0}", fieldName);
            if (_fields.ContainsKey(fieldName))
            {
                // Replaced fields are removed only after the loop, because changing an ArrayList
                // while foreach enumerates it throws InvalidOperationException.
                ArrayList ready = new ArrayList();
                foreach (Wrd.Field fld in (ArrayList)_fields[fieldName])
                {
                    try
                    {
                        if (fld != null)
                        {
                            _log.DebugFormat("\t\\_replacing field {0} in word mergfield {1}", fieldName, fld.Code.Text.Trim());
                            if (Value is Bitmap)
                                PasteLogo((Bitmap)Value, fld);
                            else if (Value is HtmlTable)
                            {
                                HtmlTable tableValue = (HtmlTable)Value;
                                // The field's result range is rebuilt from its start and end
                                // offsets, and the HTML rendering of the table is inserted over
                                // it.
                                object start = fld.Result.Start;
                                object end = fld.Result.End;
                                fld.Result = _wordDoc.Range(ref start, ref end);
                                GetHtmlTableToWord(fld.Result, tableValue);
                            }
                            else if (Value is TempHtmlData)
                            {
                                TempHtmlData tableValue = (TempHtmlData)Value;
                                object start = fld.Result.Start;
                                object end = fld.Result.End;
                                // A new field is added over the old result range, and the file is
                                // inserted at a bookmark placed just before that new field's code.
                                Wrd.Range range = _wordDoc.Range(ref start, ref end);
                                Wrd.Field field = fld.Result.Fields.Add(range);
                                InsertFileContent(field, tableValue.HtmlFilePath);
                            }
                            else if (Value is DataTable)
                            {
                                DataTable tableHeader = (DataTable)Value;
                                object start = fld.Result.Start;
                                object end = fld.Result.End;
                                fld.Result = _wordDoc.Range(ref start, ref end);
                                // Creates a table with as many rows as the DataTable has rows and
                                // Columns columns. GetHeaderDocument then fills the last table in
                                // this range.
                                fld.Result.Tables.Add(fld.Result, tableHeader.Rows.Count, tableHeader.Columns);
                                GetHeaderDocument(fld.Result, tableHeader);
                            }
                            else if (fld?.Result?.Text?.Contains("Признаки_фикт_банкротства") == true)
                            {
                                fld.Result.Text = Value.ToString();
                                int count = 0;
                                bool ita = false;
                                foreach (Wrd.Range range in fld.Result.Words)
                                {
                                    if (range.Text.Contains("beginitalic"))
                                    {
                                        ita = true;
                                        range.Text = "";
                                    }
                                    else if (range.Text.Contains("enditalic"))
                                    {
                                        ita = false;
                                        range.Text = "";
                                    }
                                    else
                                    {
                                        count++;
                                    }
                                    if (ita)
                                    {
                                        range.Italic = 1;
                                    }
                                }
                            }
                            else if (fld?.Result?.Text?.Contains("Шапка_документа") == true)
                            {
                                // A leading space and a trailing line break are added, and the
                                // beginbold and endbold markers work like the italic ones above
                                // but apply bold.
                                Value = $" {Value}" + Environment.NewLine;
                                fld.Result.Text = Value.ToString();
                                int count = 0;
                                bool ita = false;
                                foreach (Wrd.Range range in fld.Result.Words)
                                {
                                    if (range.Text.Contains("beginbold"))
                                    {
                                        ita = true;
                                        range.Text = "";
                                    }
                                    else if (range.Text.Contains("endbold"))
                                    {
                                        ita = false;
                                        range.Text = "";
                                    }
                                    else
                                    {
                                        count++;
                                    }
                                    if (ita)
                                    {
                                        range.Bold = 1;
                                    }
                                }
                            }
                            else
                            {
                                fld.Result.Text = Value.ToString();
                            }
                            // Unlink turns the field into its static result text, so later field
                            // updates cannot overwrite the inserted value and it no longer appears
                            // in Document.Fields.
                            fld.ShowCodes = false;
                            fld.Unlink();
                            ready.Add(fld);
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failure affects only this field; the loop continues with the next one.
                        _log.Error(String.Format("Error replacing field '{0}'", fieldName), ex);
                    }
                }
                foreach (Wrd.Field fld in ready)
                    ((ArrayList)_fields[fieldName]).Remove(fld);
            }
        }

        /// <summary>
        /// Clears the field's result text and saves the bitmap to a temporary .png file. The
        /// picture is inserted inline into the result range and the temporary file is deleted.
        /// Returns the same field.
        /// </summary>
        public static Wrd.Field PasteLogo(Bitmap value, Wrd.Field field)
        {
            field.Result.Text = string.Empty;
            String Path = Document._GenTmpName(string.Empty, ".png");
            value.Save(Path);
            field.Result.InlineShapes.AddPicture(Path);
            File.Delete(Path);
            return field;
        }

        public static void GetHtmlTableToWord(Wrd.Range range, HtmlTable table)
        {
            // GetTempFileName creates an empty .tmp file and returns its full path.
            string tempFileName = Path.GetTempFileName();
            // Path.Combine returns its second argument unchanged when that argument is rooted, so
            // the path stays the same here.
            tempFileName = Path.Combine(Path.GetTempPath(), tempFileName);
            // The empty temporary file is renamed with an .html extension before the table is
            // written into it.
            string newFile = tempFileName.Replace(".tmp", ".html");
            File.Move(tempFileName, newFile);
            using (StreamWriter sw = new StreamWriter(newFile, false, Encoding.UTF8, 65536))
            {
                table.WriteTableToHTML(sw);
                sw.Close();
            }
            // False as ConfirmConversions means Word converts the HTML without asking the user. A
            // failure to delete the file afterwards is ignored.
            range.InsertFile(newFile, Type.Missing, false, Type.Missing, Type.Missing);
            try
            {
                File.Delete(newFile);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Fills the last table in the range, which is the one SetField just added, from the
        /// DataTable, mapping row i and column j to the 1-based Word cell (i+1, j+1). MergeRows
        /// merges upward: at i=2 with MergeRows=2 the target row is 2-2+2=2, so Word rows 2 and 3
        /// join. MergeColumn merges rightward: at j=0 with MergeColumn=3, columns 1 to 3 join.
        /// </summary>
        public static Wrd.Tables GetHeaderDocument(Wrd.Range range, DataTable tableHeader)
        {
            int numTable = range.Tables.Count;
            for (int i = 0; i < tableHeader.Rows.Count; i++)
            {
                for (int j = 0; j < tableHeader.Rows[i].Count; j++)
                {
                    CellRow cellRow = tableHeader.Rows[i][j];
                    Wrd.Cell cell = range.Tables.Item(numTable).Cell(i + 1, j + 1);
                    cell.Range.Text = cellRow.TextItem;
                    if (cellRow.ColumnWidth > 0)
                    {
                        cell.Width = cellRow.ColumnWidth;
                    }
                    // In this branch the cell is styled before the vertical merge; the horizontal
                    // branch styles it after merging, using the merged cell's own row and column
                    // index.
                    if (cellRow.MergeRows > 0)
                    {
                        StyleCellTable(range.Tables, cellRow, i + 1, j + 1);
                        cell.Merge(range.Tables.Item(numTable).Cell(i - cellRow.MergeRows + 2, j + 1));
                    }
                    else if (cellRow.MergeColumn > 0)
                    {
                        cell.Merge(range.Tables.Item(numTable).Cell(cell.RowIndex, j + cellRow.MergeColumn));
                        if (cellRow.ColumnWidth > 0)
                        {
                            cell.Width = cellRow.ColumnWidth;
                        }
                        StyleCellTable(range.Tables, cellRow, cell.RowIndex, cell.ColumnIndex);
                    }
                    else if (cellRow.MergeAllCells)
                    {
                        // Example: a row with 2 entries in a 5-column table merges Word cell (i+1,
                        // 2) through cell (i+1, 5).
                        Wrd.Cell cellMergeAll = range.Tables.Item(numTable).Cell(i + 1, tableHeader.Rows[i].Count);
                        cellMergeAll.Merge(range.Tables.Item(numTable).Cell(cellMergeAll.RowIndex, tableHeader.Columns));
                        StyleCellTable(range.Tables, cellRow, i + 1, j + 1);
                    }
                    else
                    {
                        StyleCellTable(range.Tables, cellRow, i + 1, j + 1);
                    }
                }
            }
            return range.Tables;
        }

        /// <summary>
        /// Styles one cell of the last table in wt. Padding is in points. Only the first row gets
        /// the special top padding. DrawingAllLines draws all four single borders, DrawingLine only
        /// the bottom one and DrawingWithoutLines none. Each of these also sets the top padding of
        /// the row below; otherwise only the last row gets 20 points of bottom padding.
        /// </summary>
        public static Wrd.Tables StyleCellTable(Wrd.Tables wt, CellRow cell, int row, int columns)
        {
            int numTable = wt.Count;
            if (row == 1)
            {
                if (cell.DrawingAllLines) //сильно для заголовка серый прямоугольник
                {
                    wt.Item(numTable).Cell(row, columns).TopPadding = 2.25f;
                }
                else
                {
                    wt.Item(numTable).Cell(row, columns).TopPadding = 10f;
                }
            }
            wt.Item(numTable).Cell(row, columns).Range.Bold = cell.BoldTextItem;
            wt.Item(numTable).Cell(row, columns).Range.Font.Size = cell.FontItem.Size;
            wt.Item(numTable).Cell(row, columns).Range.Italic = cell.ItalicTextItem;
            if (cell.DrawingAllLines)
            {
                wt.Item(numTable).Cell(row, columns).Borders.Item(Wrd.WdBorderType.wdBorderTop).LineStyle = Wrd.WdLineStyle.wdLineStyleSingle;
                wt.Item(numTable).Cell(row, columns).Borders.Item(Wrd.WdBorderType.wdBorderLeft).LineStyle = Wrd.WdLineStyle.wdLineStyleSingle;
                wt.Item(numTable).Cell(row, columns).Borders.Item(Wrd.WdBorderType.wdBorderRight).LineStyle = Wrd.WdLineStyle.wdLineStyleSingle;
                wt.Item(numTable).Cell(row, columns).Borders.Item(Wrd.WdBorderType.wdBorderBottom).LineStyle = Wrd.WdLineStyle.wdLineStyleSingle;
                wt.Item(numTable).Cell(row, columns).BottomPadding = 2.25f;
                // Padding is also set on the row below when the table has one.
                if (row < wt.Item(numTable).Rows.Count)
                    wt.Item(numTable).Cell(row + 1, columns).TopPadding = 2.25f;
            }
            else if (cell.DrawingLine)
            {
                wt.Item(numTable).Cell(row, columns).Borders.Item(Wrd.WdBorderType.wdBorderBottom).LineStyle = Wrd.WdLineStyle.wdLineStyleSingle;
                wt.Item(numTable).Cell(row, columns).BottomPadding = 7f;
                if (row < wt.Item(numTable).Rows.Count)
                    wt.Item(numTable).Cell(row + 1, columns).TopPadding = 7f;
            }
            else if (cell.DrawingWithoutLines) //сильно для заголовка серый прямоугольник, горизонтальный текст
            {
                wt.Item(numTable).Cell(row, columns).BottomPadding = 2.25f;
                if (row < wt.Item(numTable).Rows.Count)
                    wt.Item(numTable).Cell(row + 1, columns).TopPadding = 2.25f;
            }
            else
            {
                if (row == wt.Item(numTable).Rows.Count)
                    wt.Item(numTable).Cell(row, columns).BottomPadding = 20f;
            }
            // Only the Top and Middle alignments are mapped. Bottom alignments match neither
            // switch, so the cell keeps its existing horizontal and vertical alignment.
            switch (cell.Alignment)
            {
                case System.Drawing.ContentAlignment.TopLeft:
                case System.Drawing.ContentAlignment.MiddleLeft:
                    wt.Item(numTable).Cell(row, columns).Range.ParagraphFormat.Alignment = Wrd.WdParagraphAlignment.wdAlignParagraphLeft; break;
                case System.Drawing.ContentAlignment.TopRight:
                case System.Drawing.ContentAlignment.MiddleRight:
                    wt.Item(numTable).Cell(row, columns).Range.ParagraphFormat.Alignment = Wrd.WdParagraphAlignment.wdAlignParagraphRight; break;
                case System.Drawing.ContentAlignment.TopCenter:
                case System.Drawing.ContentAlignment.MiddleCenter:
                    wt.Item(numTable).Cell(row, columns).Range.ParagraphFormat.Alignment = Wrd.WdParagraphAlignment.wdAlignParagraphCenter; break;
            }
            switch (cell.Alignment)
            {
                case System.Drawing.ContentAlignment.MiddleLeft:
                case System.Drawing.ContentAlignment.MiddleCenter:
                case System.Drawing.ContentAlignment.MiddleRight: wt.Item(numTable).Cell(row, columns).VerticalAlignment = Wrd.WdCellVerticalAlignment.wdCellAlignVerticalCenter; break;
                case System.Drawing.ContentAlignment.TopLeft:
                case System.Drawing.ContentAlignment.TopCenter:
                case System.Drawing.ContentAlignment.TopRight: wt.Item(numTable).Cell(row, columns).VerticalAlignment = Wrd.WdCellVerticalAlignment.wdCellAlignVerticalTop; break;
            }
            return wt;
        }

        /// <summary>
        /// Splits the trimmed field code on whitespace runs and returns the second token
        /// uppercased. Example: "MERGEFIELD Org.Name \* MERGEFORMAT" gives "ORG.NAME". A code with
        /// only two tokens, such as "MERGEFIELD Name", returns an empty string.
        /// </summary>
        public static string GetFieldName(Wrd.Field fld)
        {
            string[] parts = _regex.Split(fld.Code.Text.Trim());
            if (parts.Length > 2)
                return parts[1].ToUpper();
            else
                return string.Empty;
        }

        /// <summary>
        /// Returns the uppercased third token and needs at least four tokens. Example: "MERGEFIELD
        /// X part \* MERGEFORMAT" gives "PART".
        /// </summary>
        public static string GetFieldValue(Wrd.Field fld)
        {
            string[] parts = _regex.Split(fld.Code.Text.Trim());
            if (parts.Length > 3)
                return parts[2].ToUpper();
            else
                return string.Empty;
        }

        /// <summary>
        /// The caption is the text the field displays, trimmed of spaces and the « » marks placed
        /// around the field name.
        /// </summary>
        public static string GetCustomParamName(Wrd.Field fld)
        {
            if (fld == null || fld.Result == null || fld.Result.Text == null)
                return string.Empty;
            return fld.Result.Text.Trim(' ', '«', '»');
        }

        /// <summary>
        /// Joins the field name and the caption with a dot. In the caption, spaces become
        /// underscores, non-word characters are dropped (the Unicode-aware \W keeps Cyrillic
        /// letters), and the result is uppercased. Example: name "A.B.C" with the caption «Due
        /// date» gives "A.B.C.DUE_DATE"; an empty caption gives "A.B.C.".
        /// </summary>
        public static string GetCustomParamFullName(Wrd.Field fld)
        {
            return string.Format("{0}.{1}", GetFieldName(fld), Regex.Replace(GetCustomParamName(fld).Replace(" ", "_"), @"\W", "").ToUpper()).Trim();
        }

        /// <summary>
        /// Needs exactly three dot-separated parts with AppPrefixParam in the middle. Example:
        /// "X.ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР.T" gives "T"; any other shape gives an empty string.
        /// </summary>
        public static string GetCustomParamType(Wrd.Field fld)
        {
            string[] parts = GetFieldName(fld).Split('.');
            if (parts.Length == 3 && parts[1].ToUpper() == AppPrefixParam)
                return parts[2].ToUpper().Trim();
            else
                return string.Empty;
        }

        /// <summary>
        /// Rebuilds both indexes from scratch on every call, so removals made by SetField are
        /// forgotten and unlinked fields no longer appear. Only merge fields are indexed: custom
        /// parameters go under their full name and AppPrefixFile fields into _fieldsFile. Others go
        /// under their uppercased name, and fields with fewer than three code tokens are skipped.
        /// </summary>
        public void IndexFields()
        {
            _log.Debug("Starting of word fields indexation...");
            _fields = new Hashtable();
            _fieldsFile = new ArrayList();
            foreach (Wrd.Field fld in _wordDoc.Fields)
            {
                if (fld.Type == Wrd.WdFieldType.wdFieldMergeField)
                {
                    string fieldname = string.Empty;
                    if (!string.IsNullOrEmpty(GetCustomParamType(fld)))
                    {
                        fieldname = GetCustomParamFullName(fld);
                        if (!string.IsNullOrEmpty(fieldname))
                        {
                            if (!_fields.ContainsKey(fieldname))
                                _fields.Add(fieldname, new ArrayList());
                            ((ArrayList)_fields[fieldname]).Add(fld);
                        }
                    }
                    else
                    {
                        fieldname = GetFieldName(fld);
                        if (fieldname != string.Empty)
                        {
                            if (fieldname == AppPrefixFile)
                                _fieldsFile.Add(fld);
                            else
                            {
                                if (!_fields.ContainsKey(fieldname))
                                    _fields.Add(fieldname, new ArrayList());
                                ((ArrayList)_fields[fieldname]).Add(fld);
                            }
                        }
                    }
                }
            }
            // The dump reads every field code over COM, so it runs only when debug logging is
            // enabled.
            if (_log.IsDebugEnabled)
            {
                _log.Debug("");
                foreach (string key in _fields.Keys)
                {
                    _log.DebugFormat("-- List fields for key '{0}'", key);
                    foreach (Wrd.Field fld in (ArrayList)_fields[key])
                        _log.DebugFormat("    - Field '{0}'", fld.Code.Text.Trim());
                }
                _log.DebugFormat("-- List fields for files");
                foreach (Wrd.Field fld in _fieldsFile)
                    _log.DebugFormat("    - Field '{0}'", fld.Code.Text.Trim());
                _log.Debug("");
            }
        }

        public ArrayList ScanFields()
        {
            return ScanFields(false);
        }

        /// <summary>
        /// Returns distinct keys in the order first found. For names whose first dot part equals
        /// Config's AppPrefix, the key is the second part, or the whole uppercased name when all is
        /// true. The name is uppercased but AppPrefix is not, so only an uppercase prefix can
        /// match. Example: "P.CLIENT.NAME" gives "CLIENT" or "P.CLIENT.NAME". File fields give
        /// AppPrefixFile, a colon and the uppercased third token.
        /// </summary>
        public ArrayList ScanFields(bool all)
        {
            ArrayList keys = new ArrayList();
            foreach (Wrd.Field fld in _wordDoc.Fields)
            {
                if (fld.Type == Wrd.WdFieldType.wdFieldMergeField)
                {
                    string[] parts = _regex.Split(fld.Code.Text.Trim());
                    if (parts.Length > 2)
                    {
                        string name = parts[1].ToUpper();
                        string[] comp = name.Split('.');
                        if (comp.Length > 1 && comp[0] == Config.TheInstance.AppPrefix)
                        {
                            string k = all ? name : comp[1];
                            if (!keys.Contains(k)) keys.Add(k);
                        }
                        else if (name.Equals(AppPrefixFile))
                        {
                            string k = name + ":" + parts[2].ToUpper();
                            if (!keys.Contains(k)) keys.Add(k);
                        }
                    }
                }
            }
            return keys;
        }

        /// <summary>
        /// Adds keys not already present to the caller's list and closes the document, but keeps
        /// Word running for the next file. A missing file changes nothing.
        /// </summary>
        public void ScanFields(string fname, ArrayList keys, bool all)
        {
            if (System.IO.File.Exists(fname))
            {
                LoadDoc(fname, true);
                foreach (string k in ScanFields(all))
                    if (!keys.Contains(k)) keys.Add(k);
                CloseDocAndDisjoin();
            }
        }

        /// <summary>
        /// Only custom-parameter merge fields with both a non-empty key and a non-empty caption are
        /// collected. Duplicates are filtered through List.Contains, which relies on CustomParam's
        /// Equals.
        /// </summary>
        public List<CustomParam> ScanCustomFields()
        {
            List<CustomParam> keys = new List<CustomParam>();
            foreach (Wrd.Field fld in _wordDoc.Fields)
            {
                if (fld.Type == Wrd.WdFieldType.wdFieldMergeField && !string.IsNullOrEmpty(GetCustomParamType(fld)))
                {
                    string key = GetCustomParamFullName(fld);
                    string caption = GetCustomParamName(fld);
                    if (!string.IsNullOrEmpty(key) && !string.IsNullOrEmpty(caption))
                    {
                        CustomParam param = new CustomParam(key, caption);
                        if (!keys.Contains(param))
                            keys.Add(param);
                    }
                }
            }
            return keys;
        }

        /// <summary>
        /// Fills both caller lists from a single read-only open of the file and skips files that do
        /// not exist.
        /// </summary>
        public void ScanAllFields(string fname, ArrayList keys, List<CustomParam> custom_keys, bool all)
        {
            if (System.IO.File.Exists(fname))
            {
                LoadDoc(fname, true);
                foreach (CustomParam param in ScanCustomFields())
                    if (!custom_keys.Contains(param))
                        custom_keys.Add(param);
                foreach (string k in ScanFields(all))
                {
                    if (!keys.Contains(k))
                    {
                        keys.Add(k);
                    }
                }
                CloseDocAndDisjoin();
            }
        }

        /// <summary>
        /// Replaces the bookmark's range with the file content, without a conversion prompt. A
        /// missing file clears the range, and a missing bookmark leaves the document unchanged.
        /// </summary>
        public void InsertFileContent(object fieldName, string fileName)
        {
            if (_wordDoc.Bookmarks.Exists(fieldName.ToString()))
            {
                _log.DebugFormat("Starting of insertion in filed {0} file {1}", fieldName, fileName);
                Wrd.Range rng = _wordDoc.Bookmarks.Item(ref fieldName).Range;
                object confdoc = false;
                if (File.Exists(fileName))
                    rng.InsertFile(fileName, ref MISSING, ref confdoc, ref MISSING, ref MISSING);
                else
                    rng.Text = string.Empty;
                _log.Debug("Insertion completed OK");
            }
        }

        public void InsertFileContent(Wrd.Field fld, string fileName)
        {
            // The collapsed range sits one character before the field code, just ahead of the
            // field. Adding a bookmark named FILE again moves the existing one, so every call
            // reuses that single name. The field itself stays in place.
            object place = fld.Code.Start - 1;
            object dot = _wordDoc.Range(ref place, ref place);
            _wordDoc.Bookmarks.Add("FILE", ref dot);
            InsertFileContent("FILE", fileName);
        }

        /// <summary>
        /// The bookmarked range must start with a caption row whose cells hold texts such as
        /// "[ITEM_QTY]". For each child element a row is appended, and each attribute value is
        /// written to the column whose caption equals "[" + row name + "_" + attribute name + "]"
        /// uppercased. The caption row is deleted at the end.
        /// </summary>
        internal void FillSimpleTable(IGenerationController controller, object fieldName, IElement elem)
        {
            if (_wordDoc.Bookmarks.Exists(fieldName.ToString()))
            {
                Wrd.Range rng = _wordDoc.Bookmarks.Item(ref fieldName).Range;
                if (rng.Rows.Count > 0 && elem.HasChildElements())
                {
                    Wrd.Row tmpRow = rng.Rows.Item(1);
                    // Word ends each cell's text with "\r" and char 7. Removing char 7 and
                    // splitting on "\r" turns the cells "[A]" and "[B]" into captions[0]="[A]" and
                    // captions[1]="[B]".
                    String[] captions = rng.Text.Replace(((char)7).ToString(), "").Split('\r');
                    int cntCaptions = tmpRow.Cells.Count;
                    foreach (IElement row in elem.GetChildElements())
                    {
                        Wrd.Row newRow = rng.Rows.Add(ref MISSING);
                        foreach (IAttribute atr in row.GetAttributes())
                        {
                            string cname = "[" + row.Name + "_" + atr.Name + "]";
                            for (int i = 0; i < cntCaptions; i++)
                            {
                                if (captions[i] == cname.ToUpper())
                                    newRow.Cells.Item(1 + i).Range.Text = atr.Value.ToString();
                            }
                        }
                        // When interrupted, the method returns at once, leaving the rows added so
                        // far and the caption row in the table.
                        if (controller.IsInterrupted()) return;
                    }
                    tmpRow.Delete();
                }
            }
        }

        /// <summary>
        /// For each indexed file field it renders HTML from the named file in TplDir and xmldom
        /// into a temporary file and inserts it just before the field. Failures are logged per
        /// field. IndexFields must run first.
        /// </summary>
        public void InsertFiles(System.Xml.XmlDocument xmldom)
        {
            _log.Debug("Starting of file substitution...");
            foreach (Wrd.Field fld in _fieldsFile)
                try
                {
                    string file = Config.TheInstance.TplDir + GetFieldValue(fld);
                    _log.DebugFormat("Inserting file {0}...", file);
                    // A missing file skips only this field; later file fields are still
                    // processed, and finally still deletes this one.
                    if (!File.Exists(file)) continue;
                    // Генерируем html из шаблона и XML-данных и запихиваем в Word
                    string tmpFile = Document._GenTmpName("html", "html");
                    Document.GenerateHTML(tmpFile, file, xmldom);
                    InsertFileContent(fld, tmpFile);
                    _log.DebugFormat("Inserting of file {0} DONE", file);
                }
                catch (Exception e)
                {
                    _log.Error("Error insert file", e);
                }
                finally
                {
                    // The offset is read before Delete, since the field's code range is no longer
                    // available afterwards; the two characters before that offset are then
                    // cleared.
                    int pos = fld.Code.Start;
                    fld.Delete();
                    object fpos = pos - 2, tpos = pos;
                    _wordDoc.Range(ref fpos, ref tpos).Text = "";
                }
        }

        private bool _showdocument = true;
        /// <summary>
        /// Passed by ref for optional COM parameters so that Word applies its default for each one.
        /// </summary>
        static public object MISSING = System.Reflection.Missing.Value;
        static protected ILog _log = LogManager.GetLogger("MSWordEditor");
        /// <summary>
        /// Splits field codes into tokens on runs of whitespace.
        /// </summary>
        static protected Regex _regex = new Regex(@"\s+");
    }

    /// <summary>
    /// Wraps the path of an HTML file given as a field value, so SetField inserts that file's
    /// content instead of the value's text.
    /// </summary>
    public class TempHtmlData
    {
        public string HtmlFilePath { get; private set; }

        public TempHtmlData(string htmlFilePath)
        {
            this.HtmlFilePath = htmlFilePath;
        }
    }
}
