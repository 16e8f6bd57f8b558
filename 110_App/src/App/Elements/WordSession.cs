/*
 * Automates a COM application created from a class id: it opens or creates documents, fills marked
 * places in them with text, pictures, tables and files, then saves, shows or closes them.
 * Application and ActiveDocument are the shared state; the open methods set them, most other
 * methods read them with no null check, and ReleaseComObjects releases and nulls both. Filling
 * follows a set order: GroupItems sorts the CellRecord items of ActiveDocument.B by the tokens of
 * their A.A text into GroupedCells and UnkeyedItems, FillPlaceholder then fills and removes the
 * items under one key, and MergeXmlItems inserts a transformed XML file at each unkeyed item.
 * CollectNames, GetPairs, AddNamesFromFile and AddPairsFromFile read the same tokens only to list
 * names and values.
 */
namespace App.Elements;



using System.Collections;
using System.Diagnostics;
using System.IO;
using App.Appointments;
using Licensing;
using log4net;
using App.Adapters;
using System.Collections.Generic;
using System;
using App.Resources;
using System.Text.RegularExpressions;
using System.Xml;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Linq;

public class WordSession : IStateControl
{
    /// <summary>
    /// Nothing is set up here. Application comes into being with the first open or create call, and
    /// GroupedCells and UnkeyedItems stay null until GroupItems runs.
    /// </summary>
    public WordSession()
    {
    }

    #region Constantes

    public const string TemplateKeyword = "ШАБЛОН";
    public const string CustomParameterKeyword = "ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР";


    protected static log4net.ILog Log = log4net.LogManager.GetLogger(StringTable.dJk());

    protected SpreadsheetDocument2 Application;
    protected TableSection ActiveDocument;
    /// <summary>
    /// Splits the trimmed A.A text of a CellRecord into tokens; GetGroupName, GetItemName and
    /// CollectNames read token 1 as the group name and token 2 as the item name.
    /// </summary>
    protected static Regex TokenSplitter = new Regex(StringTable.Bnp());

    /// <summary>
    /// Passed by ref for each optional COM argument that a call leaves unset.
    /// </summary>
    public static object Missing = System.Reflection.Missing.Value;
    /// <summary>
    /// Maps an upper-case key to an ArrayList of CellRecord. GroupItems builds it anew and
    /// FillPlaceholder removes items from it once they are filled, so GroupItems must run before
    /// FillPlaceholder.
    /// </summary>
    protected Hashtable GroupedCells;
    /// <summary>
    /// Holds the items whose group token equals StringTable.dJe(); MergeXmlItems walks it, so it
    /// also needs GroupItems to have run first.
    /// </summary>
    protected ArrayList UnkeyedItems;
    /// <summary>
    /// Defaults to true. Only SaveAsAndReopen reads it, to choose between showing the saved copy
    /// and quitting the instance.
    /// </summary>
    private bool visible = true;

    public bool Visible
    {
        get { return visible; }
        set { visible = value; }
    }

    #endregion Constantes

    #region Initialisation

    /// <summary>
    /// Инициализация объекта MSWord
    /// </summary>
    /// <param name = "hidden">признак скрытой работы</param>
    private void CreateApplication(bool hidden)
    {
        // Any failure while creating the instance or changing its two settings is rethrown as
        // ApplicationException with the original as the inner exception, so callers see a single
        // exception type.
        try
        {
            Log.Debug(StringTable.diW());
            Application = (SpreadsheetDocument2) Activator.CreateInstance(System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(new Guid(StringTable.BkZ())));

            // A hidden instance has E.A and D set to false; MakeInteractive later sets the same
            // two back to true.
            if (hidden)
            {
                Application.E.A = false;
                Application.D = false;
            }

            Log.Debug(StringTable.diw());
        }
        catch (Exception ex)
        {
            throw new ApplicationException(StringTable.diX(), ex);
        }
    }

    /// <summary>
    /// Отрыть документ.
    /// </summary>
    /// <param name = "filePath">путь к файлу</param>
    /// <param name = "readOnly">признак открытия только для чтения</param>
    public void OpenDocument(string filePath, bool readOnly)
    {
        Log.DebugFormat(StringTable.dix(), filePath);

        // An existing instance is reused, so several files can be opened one after another in it;
        // a hidden instance is created only when none exists.
        if (Application == null)
            CreateApplication(true);

        object path = filePath;
        object readOnlyFlag = readOnly;

        // Only the first and third optional arguments carry values, namely the path and the
        // read-only flag; all the others pass Missing.
        ActiveDocument = Application.a.Open(ref path, ref Missing, ref readOnlyFlag, ref Missing,  ref Missing, ref Missing,
                               ref Missing,  ref Missing, ref Missing, ref Missing,  ref Missing,  ref Missing);
    }

    /// <summary>
    /// Открытие документа по строке - шаблону.
    /// </summary>
    /// <param name = "template">строка с шаблоном</param>
    /// <param name = "contentFile">файл, вставляемый в документ</param>
    /// <param name = "caption">заголовок окна документа</param>
    /// <param name = "fileName">Имя для сохранения файла</param>
    public void CopyTemplateAndOpen(string template, string contentFile, string caption, string fileName)
    {
        Log.DebugFormat(StringTable.diY(), template, contentFile);
        // Starts a hidden instance only when none exists, so an instance left by a scan is reused.
        if (Application == null)
            CreateApplication(true);

        // An empty fileName yields a fresh temporary path. A null fileName is not equal to
        // string.Empty, so it reaches File.Copy, which throws ArgumentNullException.
        string execPath = fileName != string.Empty ? fileName : XmlReport.CreateTempPath(StringTable.bki(), StringTable.bki());

        // File.Copy without overwrite throws IOException when the target exists, so any old file
        // at that path is removed first.
        if (File.Exists(execPath))
            File.Delete(execPath);

        File.Copy(template, execPath);
        FileInfo info = new FileInfo(execPath);

        // A copy of a read-only template keeps the read-only attribute. Because ^= toggles the
        // flag, the check makes it only ever clear it, leaving a writable file that OpenDocument
        // opens with readOnly false.
        if ((info.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
            info.Attributes ^= FileAttributes.ReadOnly;

        OpenDocument(execPath, false);
        // contentFile is inserted at the entry named StringTable.diy(); if no file exists at
        // contentFile, that entry is emptied instead (see InsertFileAtBookmark).
        InsertFileAtBookmark(StringTable.diy(), contentFile);

        // C.a.A is set to S.A while the document is being prepared; MakeInteractive and
        // OpenWithEvents set it to S.B.
        ActiveDocument.C.a.A = Licensing.S.A;
        ActiveDocument.C.A = caption;

        Log.Debug(StringTable.diZ());
    }

    /// <summary>
    /// Сохранить документ.
    /// </summary>
    public void Start()
    {
        // Does nothing when no document is open. Otherwise it sets back the settings that a hidden
        // start cleared, then saves the document in place.
        if (ActiveDocument != null)
        {
            MakeInteractive();
            ActiveDocument.Save();
        }
    }


    public void SaveAsDocument(string fileName)
    {
        SaveAsWithFormat(fileName, 8);
    }

    public void SaveAsWithFormat(string fileName, int format)
    {
        // ActiveDocument must be open. All eleven SaveAs arguments are passed explicitly, but only
        // the path and the format code come from the caller.
        object path = fileName;
        object fileFormat = format;
        object lockComments = false;
        object password = StringTable.ao();
        object addToRecentFiles = true;
        object writePassword = StringTable.ao();
        object readOnlyRecommended = false;
        object embedTrueTypeFonts = false;
        object saveNativePictureFormat = false;
        object saveFormsData = false;
        object saveAsAoceLetter = false;
        ((Licensing.U) ActiveDocument).SaveAs(ref path, ref fileFormat,  ref lockComments,  ref password,  ref addToRecentFiles,  ref writePassword,
                               ref readOnlyRecommended,  ref embedTrueTypeFonts,  ref saveNativePictureFormat,  ref saveFormsData,  ref saveAsAoceLetter);
    }

    /// <summary>
    /// Создать новый документ по шаблону.
    /// </summary>
    /// <param name = "templatePath">путь к шаблону</param>
    /// <param name = "caption">заголовок окна документа</param>
    public void NewDocumentFromTemplate(string templatePath, string caption)
    {
        object template = templatePath;

        // Unlike OpenDocument, this creates a new hidden instance on every call, even when one
        // already exists, and stores it in Application.
        CreateApplication(true);
        ActiveDocument = Application.a.Add(ref template, ref Missing,  ref Missing,  ref Missing);
        ActiveDocument.C.a.A = Licensing.S.A;
        ActiveDocument.C.A = caption;
    }

    public static void OpenInShell(string filePath)
    {
        // UseShellExecute lets the operating system open the file with the program associated with
        // it; without it, Process.Start would try to run the file itself as a program.
        Process.Start(new ProcessStartInfo(filePath) { UseShellExecute = true });
    }

    /// <summary>
    /// Открытие документа с подпиской на событие закрытия документа.
    /// </summary>        
    /// <param name = "filePath">путь к файлу</param>
    /// <param name = "closeHandler">обработчик события закрытия документа</param>
    public void OpenWithEvents(string filePath, Licensing.a closeHandler)
    {
        object path = filePath;

        // Creates a new non-hidden instance on each call; the file opens with every optional
        // argument left Missing.
        CreateApplication(false);
        ActiveDocument = Application.a.Open(ref path, ref Missing, ref Missing, ref Missing,
                               ref Missing,  ref Missing,  ref Missing, ref Missing,  ref Missing, ref Missing,  ref Missing, ref Missing);

        // The handler is attached to the event named StringTable.BlD() on the
        // WordApplicationEvents interface; a null handler just skips the subscription.
        if (closeHandler != null)
            new ComAwareEventInfo(typeof(WordApplicationEvents), StringTable.BlD()).AddEventHandler(Application, closeHandler);

        ActiveDocument.C.a.A = Licensing.S.B;

        // These same two steps also end Stop and the visible branch of SaveAsAndReopen.
        Application.C = true;
        Application.Activate();
    }

    public void SaveAsAndReopen(string sourcePath, string fileName, string caption)
    {
        object saveChanges = false;
        // The source path is resolved against the process's current directory before it is handed
        // to the COM call.
        object source = Path.GetFullPath(sourcePath);

        CreateApplication(false);
        ActiveDocument = Application.a.Open( ref source, ref Missing, ref Missing, ref Missing,
                               ref Missing, ref Missing, ref Missing,  ref Missing,  ref Missing, ref Missing,  ref Missing, ref Missing);

        // An empty fileName yields a temporary path, which the method deletes at its end; format
        // code 0 is fixed.
        object target = fileName != string.Empty ? fileName : XmlReport.CreateTempPath(StringTable.bki(), StringTable.bki());
        object format = 0;
        object readOnly = false;

        ((Licensing.U) ActiveDocument).SaveAs( ref target, ref format, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing);
        ((Licensing.U) ActiveDocument).Close( ref saveChanges, ref Missing, ref Missing);

        // When Visible is true, the saved copy is shown. A named file is opened writable, while a
        // temporary file only serves as the template of a new document, since that file is deleted
        // below; ActiveDocument.b records which of the two was used. When Visible is false, Clear
        // quits the instance without saving.
        if (Visible)
        {
            if (fileName != string.Empty)
                ActiveDocument = Application.a.Open( ref target, ref Missing, ref readOnly, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing, ref Missing,  ref Missing,  ref Missing);
            else
                ActiveDocument = Application.a.Add( ref target,  ref Missing,  ref Missing,  ref Missing);

            ActiveDocument.C.A = caption;
            ActiveDocument.b = fileName != string.Empty;
            Application.C = true;
            Application.Activate();
        }
        else Clear();

        // After Clear, both references are already null and this call does nothing. In the visible
        // case it drops this object's references while the application stays open for the user.
        ReleaseComObjects();

        try
        {
            // Only a temporary copy is deleted, and any failure to delete it is only logged at
            // debug level.
            if (fileName == string.Empty)
                File.Delete(target.ToString());
        }
        catch (Exception ex)
        {
            Log.Debug(StringTable.diz(), ex);
        }
    }


    #endregion Initialisation

    #region Закрытие

    public void ReleaseComObjects()
    {
        // The document is released before the application it belongs to; neither is closed or quit
        // here.
        ReleaseDocument();
        ReleaseApplication();
    }

    private void ReleaseDocument()
    {
        if (ActiveDocument != null)
        {
            Marshal.ReleaseComObject(ActiveDocument);
            ActiveDocument = null;
        }
    }

    private void ReleaseApplication()
    {
        if (Application != null)
        {
            Marshal.ReleaseComObject(Application);
            Application = null;
        }
    }

    internal void CloseDocument()
    {
        // Unlike ReleaseDocument, this first closes the document with all three arguments Missing
        // and keeps Application, so AddNamesFromFile and AddPairsFromFile can open the next file
        // in the same instance.
        if (ActiveDocument != null)
        {
            var document = ActiveDocument;
            object questionSave = Type.Missing;
            object files = Type.Missing;
            object closeApp = Type.Missing;
            ((Licensing.U) document).Close( ref questionSave,  ref files,  ref closeApp);
            Marshal.ReleaseComObject(ActiveDocument);
            ActiveDocument = null;
        }
    }

    private void MakeInteractive()
    {
        // Needs both ActiveDocument and Application to be set; it reverses the settings that
        // CreateApplication(true) and the preparing methods made.
        ActiveDocument.C.a.A = Licensing.S.B;

        Application.E.A = true;
        Application.D = true;
    }

    public void Stop()
    {
        // Hands the application over to the user: it stays running and active while this object
        // drops its references, so any later call needs a new open.
        MakeInteractive();
        Application.C = true;
        Application.Activate();

        ReleaseComObjects();
    }

    public void Clear()
    {
        try
        {
            // Quits without saving. If Quit throws, the error is only logged and ReleaseComObjects
            // is skipped, so both references stay set.
            if (Application != null)
            {
                object save = false;
                ((Licensing.t) Application).Quit(ref save,  ref Missing, ref Missing);

                ReleaseComObjects();
            }
        }
        catch (Exception ex)
        {
            Log.Debug(StringTable.dJA(), ex);
        }
    }

    #endregion Закрытие

    #region Процедуры работы с текстом

    /// <summary>
    /// Замена строки в документе на значение.
    /// </summary>
    /// <param name = "findText">искомый текст</param>
    /// <param name = "replaceText">заполняемый текст</param>
    public void ReplaceText(string findText, string replaceText)
    {
        // Works on h, taken from Application.b.b: D gets findText, h.d.A gets replaceText, and the
        // flags below are fixed. Both ClearFormatting calls come before the property writes.
        Licensing.H h = Application.b.b;

        h.ClearFormatting();
        h.d.ClearFormatting();

        h.D = findText;
        h.d.A = replaceText;
        h.A = true;
        h.E = Licensing.p.A;
        h.e = false;
        h.B = true;
        h.c = true;
        h.b = false;
        h.C = false;
        h.a = false;

        object replace = Licensing.r.B;

        // Licensing.r.B is the eleventh of fifteen arguments and the only one that is not Missing.
        // The bool that Execute returns is ignored, so a search with no match passes silently.
        h.Execute( ref Missing,  ref Missing,  ref Missing,  ref Missing,  ref Missing,  ref Missing, ref Missing,  ref Missing, ref Missing,  ref Missing,  ref replace,  ref Missing, ref Missing, ref Missing,  ref Missing);
    }

    public bool FindText(string text)
    {
        // Set up like ReplaceText, except that only h is cleared, h.d.A gets StringTable.ao(), E
        // is p.a instead of p.A, and B is false. All fifteen Execute arguments are Missing, and
        // the result of Execute is returned as is.
        Licensing.H h = Application.b.b;
        h.ClearFormatting();
        h.D = text;
        h.d.A = StringTable.ao();
        h.A = true;
        h.E = Licensing.p.a;
        h.e = false;
        h.B = false;
        h.c = true;
        h.b = false;
        h.C = false;
        h.a = false;

        if (h.Execute( ref Missing,  ref Missing,  ref Missing,  ref Missing,  ref Missing,  ref Missing, ref Missing,  ref Missing,  ref Missing,  ref Missing,  ref Missing, ref Missing, ref Missing, ref Missing, ref Missing))
        {
            return true;
        }
        return false;
    }

    public void DoNothing()
    {
    }

    #endregion Процедуры работы с текстом

    #region Процедуры работы с таблицами

    public void SetBookmarkText(object name, string text)
    {
        // An unknown name is ignored. Exists takes the name's string, while Item takes the object
        // itself by ref.
        if (ActiveDocument.a.Exists(name.ToString()))
            ActiveDocument.a.Item(ref name).a.A = text;
    }


    public void FillPlaceholder(string name, Object value)
    {
        // Fills each CellRecord stored under name in GroupedCells with value, choosing how by the
        // runtime type of value; a name with no entry does nothing.
        Log.DebugFormat(StringTable.dIO(), name);

        // Если закладка имеется в списке из документа.
        if (GroupedCells.ContainsKey(name))
        {
            // Filled items are gathered here and removed after the loop, because removing from an
            // ArrayList while foreach walks it throws InvalidOperationException.
            ArrayList removeList = new ArrayList();
            // Перебор закладок
            foreach (CellRecord field in (ArrayList) GroupedCells[name])
            {
                try
                {
                    // Null entries are skipped and left in the list.
                    if (field != null)
                    {
                        Log.DebugFormat(StringTable.dJa(), name, field.A.A.Trim());
                        // Order matters: TableWriter derives from CellGrid, so it must be tested
                        // before CellGrid, or it would take the table branch.
                        if (value is System.Drawing.Bitmap)
                            InsertPicture((Bitmap) value, field);
                        else if (value is TableWriter)
                        {
                            TableWriter tmp = (TableWriter) value;
                            // field.B is replaced by a range taken from ActiveDocument over the
                            // same a..B bounds, and the generated file is inserted there.
                            object start = field.B.a;
                            object end = field.B.B;
                            field.B = ((Licensing.U) ActiveDocument).Range(ref start, ref end);
                            InsertGeneratedFile(field.B, tmp);
                        }
                        else if (value is TextContent)
                        {
                            // A new CellRecord is added over the same bounds, and AddBookmarkText
                            // inserts the file whose path is tmp.Text; if no such file exists, the
                            // new entry is emptied.
                            TextContent tmp = (TextContent) value;
                            object start = field.B.a;
                            object end = field.B.B;
                            Licensing.J r1 = ((Licensing.U) ActiveDocument).Range(ref start, ref end);
                            object fieldType = Type.Missing;
                            object fieldText = Type.Missing;
                            object preserveFormatting = Type.Missing;
                            CellRecord g1 = field.B.D.Add(r1, ref fieldType, ref fieldText, ref preserveFormatting);
                            AddBookmarkText(g1, tmp.Text);
                        }
                        else if (value is CellGrid)
                        {
                            CellGrid tmp = (CellGrid) value;
                            object start = field.B.a;
                            object end = field.B.B;
                            field.B = ((Licensing.U) ActiveDocument).Range(ref start, ref end);
                            // Add receives the row count of tmp.Rows and tmp.RowCount. FillTable
                            // then addresses cells from (1,1) up to those counts, and uses
                            // RowCount as the last column when it merges hidden cells.
                            field.B.C.Add(field.B, tmp.Rows.Count, tmp.RowCount, ref Missing, ref Missing);
                            FillTable(field.B, tmp);
                        }
                        else if (field.B?.A?.Contains(StringTable.dJB()) == true)
                        {
                            field.B.A = value.ToString();

                            int count = 0;
                            bool isModify = false;

                            // A range holding dJb() starts a marked run and one holding dJC() ends
                            // it; both marker ranges are blanked. Each range inside the run, the
                            // opening one included, gets e = 1: for ranges [x, open, y, close, z],
                            // open and y get e = 1, while x, close and z do not.
                            foreach (Licensing.J bookmarkRange in field.B.c)
                            {
                                if (bookmarkRange.A.Contains(StringTable.dJb()))
                                {
                                    isModify = true;
                                    bookmarkRange.A = StringTable.ao();
                                }
                                else if (bookmarkRange.A.Contains(StringTable.dJC()))
                                {
                                    isModify = false;
                                    bookmarkRange.A = StringTable.ao();
                                }
                                else count++;

                                if (isModify)
                                {
                                    bookmarkRange.e = 1;
                                }
                            }
                        }
                        else if (field.B?.A?.Contains(StringTable.dJc()) == true)
                        {
                            // Here value is wrapped as StringTable.d() + value + a new line, the
                            // markers are Cbf() and CbG(), and the run sets E instead of e;
                            // otherwise the marking works as in the branch above.
                            value = StringTable.d() + value + Environment.NewLine;
                            field.B.A = value.ToString();

                            int count = 0;
                            bool isModify = false;

                            foreach (Licensing.J bookmarkRange in field.B.c)
                            {
                                if (bookmarkRange.A.Contains(StringTable.Cbf()))
                                {
                                    isModify = true;
                                    bookmarkRange.A = StringTable.ao();
                                }
                                else if (bookmarkRange.A.Contains(StringTable.CbG()))
                                {
                                    isModify = false;
                                    bookmarkRange.A = StringTable.ao();
                                }
                                else count++;

                                if (isModify)
                                {
                                    bookmarkRange.E = 1;
                                }
                            }
                        }
                        else
                        {
                            // Any other value is written through ToString. A null value throws
                            // here; the error is logged and the item stays in the list for the
                            // next call.
                            field.B.A = value.ToString();                            
                        }

                        // Once b is cleared and Unlink has run, the item is queued for removal, so
                        // a second call with the same name finds nothing left to fill.
                        field.b = false;
                        field.Unlink();

                        removeList.Add(field);
                    }
                }
                catch (Exception ex)
                {
                    // A failing item is logged and kept in the list, so a later call with the same
                    // name retries it.
                    Log.Error(string.Format(StringTable.dJD(), name), ex);
                    continue;
                }
            }  


            foreach (CellRecord gs in removeList)
                ((ArrayList) GroupedCells[name]).Remove(gs);
        }
    }

    public static CellRecord InsertPicture(Bitmap image, CellRecord field)
    {
        // field.B.A is emptied before the picture is added through field.B.f. If Save or
        // AddPicture throws, the temporary file is not deleted and the exception reaches the
        // caller; FillPlaceholder catches it for each item.
        field.B.A = string.Empty;
        string path = XmlReport.CreateTempPath(string.Empty, StringTable.RQ());

        image.Save(path);// Сохраняем рисунок во временный файл.
        field.B.f.AddPicture( path,  ref Missing, ref Missing,  ref Missing);
        File.Delete(path);// Удаляем временный файл

        return field;// Возвращаем ссылку на закладку, которую передали в процедуру.
    }

    public static void InsertGeneratedFile(Licensing.J range, TableWriter table)
    {
        // GetTempFileName creates an empty file. That file is then renamed by replacing each dJd()
        // in its path with mu(), and the generated text is written over it.
        string filePath = Path.GetTempFileName();
        filePath = Path.Combine(Path.GetTempPath(), filePath);

        // Создание временного файла
        string path = filePath.Replace(StringTable.dJd(), StringTable.mu());
        File.Move(filePath, path);
        // The stream uses UTF-8 with a 64 KB buffer and overwrites the file; it is closed before
        // InsertFile, so all the text is flushed to disk first.
        using (var writer = new StreamWriter(path, false, System.Text.Encoding.UTF8, 65536))
        {
            table.WriteTo(writer);
            writer.Close();
        }

        object confirmConversions = System.Type.Missing;
        object link = false;
        object attachment = System.Type.Missing;
        object range2 = System.Type.Missing;
        // Inserted with link set to false and the range argument left Missing. If InsertFile
        // throws, the temporary file is left behind.
        range.InsertFile( path, ref range2, ref confirmConversions,  ref link, ref attachment);
        // Удаление временного файла
        try
        {
            // Delete errors are swallowed, so a table that was inserted is not reported as failed
            // because of the temporary file.
            File.Delete(path);
        }
        catch (Exception)
        {
        }
    }

    // Функция,заполняющая таблицу значениями
    public static Licensing.M FillTable(Licensing.J range, CellGrid grid)
    {
        // Определение индекса таблицы
        int count = range.C.A;

        // Перебор строк
        for (int i = 0; i < grid.Rows.Count; i++)
        {
            // перебор ячеек
            for (int j = 0; j < grid.Rows[i].Count; j++)
            {
                // Grid positions are 0-based and cells 1-based, so grid cell (i, j) maps to Cell(i
                // + 1, j + 1) of range.C.Item(count). Scale is applied before any merge; the
                // Spacing, Rotation and IsHidden cases are checked in that order, and each ends
                // with continue, so a cell takes at most one of them.
                TextCell tmp = (grid.Rows[i][j]);
                // Текущая ячейка
                Licensing.d ts = range.C.Item(count).Cell(i + 1, j + 1);
                ts.A.A = tmp.Text;
                
                if (tmp.Scale > 0)
                {
                    ts.b = tmp.Scale;
                }

                if (tmp.Spacing > 0)
                {
                    FormatCell(range.C, tmp, i + 1, j + 1);

                    // Spacing counts rows upward, ending at the current row. At i = 4 (row 5) with
                    // Spacing 3, posx = 4 - 3 + 2 = 3, so rows 3 to 5 are merged; the cell is
                    // formatted before the merge.
                    int posx = i - tmp.Spacing + 2;
                    ts.Merge(range.C.Item(count).Cell(posx, j + 1));
                    continue;
                }

                if (tmp.Rotation > 0)
                {
                    // Rotation counts columns from the current one. At j = 1 (column 2) with
                    // Rotation 3, the merge reaches column 1 + 3 = 4, covering columns 2 to 4;
                    // Scale is set again, and the merged cell is formatted at the coordinates its
                    // a and B report.
                    ts.Merge(range.C.Item(count).Cell(ts.a, j + tmp.Rotation));
                    if (tmp.Scale > 0)
                    {
                        ts.b = tmp.Scale;
                    }
                    FormatCell(range.C, tmp, ts.a, ts.B);
                    continue;
                }

                if (tmp.IsHidden)
                {
                    // Последняя ячейка в строке
                    Licensing.d ts2 = range.C.Item(count).Cell(i + 1, grid.Rows[i].Count);
                    // The row's last cell, at column Rows[i].Count, is merged up to column
                    // RowCount. With 3 cells and RowCount 5, columns 3 to 5 are joined, while the
                    // hidden cell itself is formatted at its own position.
                    ts2.Merge(range.C.Item(count).Cell(ts2.a, grid.RowCount));

                    FormatCell(range.C, tmp, i + 1, j + 1);
                    continue;
                }

                FormatCell(range.C, tmp, i + 1, j + 1);
            }
        }

        return range.C;
    }

    // Процедура, заполняющая формат таблицы
    public static Licensing.M FormatCell(Licensing.M tables, TextCell cell, int row, int column)
    {
        // All changes go to tables.Item(count), where count is read from tables.A. cell.CellFont
        // must not be null here, unlike in TableWriter.WriteCell, which checks it.
        int count = tables.A;// Определение текущей таблицы
        // Если это первая ячейка
        if (row == 1)
        {
            // Only cells in row 1 get D: 2.25 when the cell is italic, otherwise 10.0.
            if (cell.IsItalic)
            {
                tables.Item(count).Cell(row, column).D = 2.25f;
            }
            else
            {
                tables.Item(count).Cell(row, column).D = 10.0f;
            }
        }

        // Расположение содержимого ячейки
        tables.Item(count).Cell(row, column).A.E = cell.Width;
        // Размер текста
        tables.Item(count).Cell(row, column).A.b.A = cell.CellFont.Size;
        // Выделение текста полужирным
        tables.Item(count).Cell(row, column).A.e = cell.Height;

        // Если подкладка
        if (cell.IsItalic)
        {
            // The style flags are checked in the order IsItalic, IsBold, IsUnderlined, so a cell
            // with several of them gets only the first. Each styled case sets d of this cell and D
            // of the cell below to the same value: 2.25, 7.0 and 2.25 respectively.
            tables.Item(count).Cell(row, column).c.Item(Licensing.n.A).a = AlignmentKind.a;
            tables.Item(count).Cell(row, column).c.Item(Licensing.n.a).a = AlignmentKind.a;
            tables.Item(count).Cell(row, column).c.Item(Licensing.n.b).a = AlignmentKind.a;
            tables.Item(count).Cell(row, column).c.Item(Licensing.n.B).a = AlignmentKind.a;
            tables.Item(count).Cell(row, column).d = 2.25f;
            tables.Item(count).Cell(row + 1, column).D = 2.25f;
        }
        // Если итог
        else if (cell.IsBold)
        {
            tables.Item(count).Cell(row, column).c.Item(Licensing.n.B).a = AlignmentKind.a;
            tables.Item(count).Cell(row, column).d = 7.0f;
            tables.Item(count).Cell(row + 1, column).D = 7.0f;
        }
        // Если податок
        else if (cell.IsUnderlined)
        {
            tables.Item(count).Cell(row, column).d = 2.25f;
            tables.Item(count).Cell(row + 1, column).D = 2.25f;
        }
        else
        {
            // A plain cell gets d = 20 only when row equals tables.Item(count).a.A; other plain
            // cells get no d at all.
            if (row == tables.Item(count).a.A)
            {
                tables.Item(count).Cell(row, column).d = 20.0f;
            }
        }

        // Горизонтальное выравнивание текста в ячейке
        switch (cell.Alignment)
        {
            // Bottom alignments match no case in either switch, so they leave A.d.A and C
            // unchanged.
            case ContentAlignment.TopLeft:
            case ContentAlignment.MiddleLeft:
                tables.Item(count).Cell(row, column).A.d.A = Licensing.q.A;
                break;
            case ContentAlignment.TopRight:
            case ContentAlignment.MiddleRight:
                tables.Item(count).Cell(row, column).A.d.A = Licensing.q.B;
                break;
            case ContentAlignment.TopCenter:
            case ContentAlignment.MiddleCenter:
                tables.Item(count).Cell(row, column).A.d.A = Licensing.q.a;
                break;
        }

        // Вертикальное выравнивание текста в ячейке
        switch (cell.Alignment)
        {
            case ContentAlignment.MiddleLeft:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.MiddleRight:
                tables.Item(count).Cell(row, column).C = Licensing.O.a;
                break;
            case ContentAlignment.TopLeft:
            case ContentAlignment.TopCenter:
            case ContentAlignment.TopRight:
                tables.Item(count).Cell(row, column).C = Licensing.O.A;
                break;
        }

        return tables;
    }

    public static string GetGroupName(CellRecord field)
    {
        // Needs more than two tokens. For tokens [t0, "ab", "cd", t3], the group is "AB", and
        // GetItemName returns "CD"; GetItemName needs more than three tokens, so for [t0, "ab",
        // "cd"] it returns string.Empty.
        string[] re = TokenSplitter.Split(field.A.A.Trim());
        if (re.Length > 2)
        {
            return re[1].ToUpper();
        }
        return string.Empty;
    }

    public static string GetItemName(CellRecord field)
    {
        string[] re = TokenSplitter.Split(field.A.A.Trim());
        if (re.Length > 3)
        {
            return re[2].ToUpper();
        }
        return string.Empty;
    }

    public static string GetCleanText(CellRecord field)
    {
        // A null item, range or text gives string.Empty. Otherwise spaces and « » are stripped
        // from both ends only, so " «Name» " becomes "Name".
        if (field == null || field.B == null || field.B.A == null)
            return string.Empty;

        return field.B.A.Trim(' ', '«', '»');
    }

    public static string GetFormattedValue(CellRecord field)
    {
        // Builds the key for tagged items: format aVJ() receives the group name and the cleaned
        // text, with each d() replaced by x(), matches of BLE() removed and the whole upper-cased;
        // the result is trimmed.
        return string.Format(StringTable.aVJ(),
                             GetGroupName(field),
                             Regex.Replace(GetCleanText(field).Replace(StringTable.d(), StringTable.x()),
                                                 StringTable.BLE(), StringTable.ao()).ToUpper()).Trim();
    }

    public static string GetTagName(CellRecord field)
    {
        // Only a group name of exactly three dot-separated parts whose middle part equals BlF()
        // yields a tag. "A.T.C", with T equal to BlF(), gives "C"; two or four parts give
        // string.Empty.
        string[] re = GetGroupName(field).Split(new char[] { '.' });
        if (re.Length == 3)
        {
            if (re[1].ToUpper() == StringTable.BlF())
            {
                return re[2].ToUpper().Trim();
            }
        }

        return string.Empty;
    }

    public void GroupItems()
    {
        Log.Debug(StringTable.dJE());
        // Both collections are replaced on each call, dropping anything left over from an earlier
        // grouping.
        GroupedCells = new Hashtable();
        UnkeyedItems = new ArrayList();
        foreach (CellRecord nextVar in ActiveDocument.B)
        {
            // Only items whose a equals SpreadsheetConstants.ac take part.
            if (nextVar.a == SpreadsheetConstants.ac)
            {
                string fileName = string.Empty;
                // Tagged items are keyed by GetFormattedValue, and untagged ones by their group
                // name; several items with the same key share one list.
                if (!string.IsNullOrEmpty(GetTagName(nextVar)))
                {
                    fileName = GetFormattedValue(nextVar);
                    if (!string.IsNullOrEmpty(fileName))
                    {
                        if (!GroupedCells.ContainsKey(fileName))
                        {
                            GroupedCells.Add(fileName, new ArrayList());
                        }
                        ((ArrayList) GroupedCells[fileName]).Add(nextVar);
                    }
                }
                else
                {
                    // An empty group name drops the item. The name dJe() sends it to UnkeyedItems
                    // instead of GroupedCells.
                    fileName = GetGroupName(nextVar);
                    if (fileName != String.Empty)
                    {
                        if (fileName == StringTable.dJe())
                        {
                            UnkeyedItems.Add(nextVar);
                        }
                        else
                        {
                            if (!GroupedCells.ContainsKey(fileName))
                            {
                                GroupedCells.Add(fileName, new ArrayList());
                            }

                            ((ArrayList) GroupedCells[fileName]).Add(nextVar);
                        }
                    }
                }
            }
        }
        // The dump of keys and items is built only when debug logging is on.
        if (Log.IsDebugEnabled)
        {
            Log.Debug(StringTable.ao());
            foreach (string key in GroupedCells.Keys)
            {
                Log.DebugFormat(StringTable.dJF(), key);
                foreach (CellRecord nextVar in (ArrayList) GroupedCells[key])
                {
                    Log.DebugFormat(StringTable.dJf(), nextVar.A.A.Trim());
                }
            }
            Log.DebugFormat(StringTable.dJG());
            foreach (CellRecord bookMark in UnkeyedItems)
            {
                Log.DebugFormat(StringTable.dJf(), bookMark.A.A.Trim());
            }
            Log.Debug(StringTable.ao());
        }
    }

    /// <summary>
    /// Получение полного пути к каждому файлу шаблона документов из документа Word
    /// </summary>
    /// <returns>список полных пути к каждому файлу шаблона</returns>
    public ArrayList GetItemNames()
    {
        return CollectNames(false);
    }

    /// <summary>
    /// Lists distinct names from items whose a equals ac and whose text splits into more than two
    /// tokens.
    /// </summary>
    public ArrayList CollectNames(bool withGroup)
    {
        ArrayList fullPaths = new ArrayList();

        foreach (CellRecord bookMark in ActiveDocument.B)
        {
            if (bookMark.a == SpreadsheetConstants.ac)
            {
                string[] parts = TokenSplitter.Split(bookMark.A.A.Trim());
                if (parts.Length > 2)
                {
                    var value = parts[1].ToUpper();
                    
                    string[] path = value.Split(new char[] { '.' });
                    // value is upper-cased before it is split, so path[0] matches only if
                    // AppSettings2.Instance.AppDirectory is upper-case too. For value "R.ITEM"
                    // with AppDirectory "R", withGroup gives "R.ITEM" and otherwise "ITEM".
                    if (path.Length > 1 && path[0] == AppSettings2.Instance.AppDirectory)
                    {
                        string str = withGroup ? value : path[1];
                        // ArrayList.Contains compares strings by value, so each name appears only
                        // once.
                        if (!fullPaths.Contains(str))
                        {
                            fullPaths.Add(str);
                        }
                    }
                    else if (value == StringTable.dJe())
                    {
                        // Unkeyed items add their group and item tokens joined by Ob(); parts[2]
                        // exists because of the length check above.
                        var str = value + StringTable.Ob() + parts[2].ToUpper();
                        if (!fullPaths.Contains(str))
                        {
                            fullPaths.Add(str);
                        }
                    }
                }
            }
        }

        return fullPaths;
    }

    /// <summary>
    /// Сбор закладок из Word-документа типа SubPrintInstance
    /// </summary>
    /// <param name="path">путь к ворддокументу</param>
    /// <param name="fullPaths">ссылка на список с путями к файлам шаблонов</param>
    public void AddNamesFromFile(string path, ArrayList fullPaths, bool withGroup)
    {
        // A missing path adds nothing. The file opens read-only in the current instance, or in a
        // new hidden one, and CloseDocument closes it but keeps the instance for the next file.
        if (File.Exists(path))
        {
            OpenDocument(path, true);
            foreach (string nextVar in CollectNames(withGroup))
            {
                if (!fullPaths.Contains(nextVar))
                {
                    fullPaths.Add(nextVar);
                }
            }
            CloseDocument();
        }
    }

    public List<ReportParameter> GetPairs()
    {
        List<ReportParameter> list = new List<ReportParameter>();
        // Pairs come only from tagged items whose key and cleaned text are both non-empty;
        // List.Contains uses ReportParameter's own equality to skip repeats.
        foreach (CellRecord bookMark in ActiveDocument.B)
        {
            if (bookMark.a == SpreadsheetConstants.ac)
            {
                if (!string.IsNullOrEmpty(GetTagName(bookMark)))
                {
                    var key = GetFormattedValue(bookMark);
                    var text = GetCleanText(bookMark);
                    if (!string.IsNullOrEmpty(key)
                        && !string.IsNullOrEmpty(text))
                    {
                        ReportParameter item = new ReportParameter(key, text);
                        if (!list.Contains(item))
                        {
                            list.Add(item);
                        }
                    }
                }
            }
        }
        return list;
    }

    /// <summary>
    /// Сбор закладок из Word-документа типа PostShablon
    /// </summary>
    /// <param name="path">путь к ворддокументу</param>
    /// <param name="fullPaths">ссылка на список с путями к файлам шаблонов</param>
    /// <param name="paths"> ранее заполненный список</param>
    public void AddPairsFromFile(string path, ArrayList fullPaths, List<ReportParameter> paths, bool withGroup)
    {
        // Works like AddNamesFromFile, but collects both the pairs and the names from a single
        // opening of the file.
        if (File.Exists(path))
        {
            // Открытие документа
            OpenDocument(path, true);
            // Перебор документов шаблонов
            foreach (ReportParameter nextVar in GetPairs())
            {
                if (!paths.Contains(nextVar))
                {
                    paths.Add(nextVar);
                }
            }

            foreach (string nextVar in CollectNames(withGroup))
            {
                if (!fullPaths.Contains(nextVar))
                {
                    fullPaths.Add(nextVar);
                }
            }
            // Закрытие документа
            CloseDocument();
        }
    }

    public void InsertFileAtBookmark(object name, string filePath)
    {
        // An unknown name does nothing. When the file is missing, the entry's range is emptied
        // instead of being left as it was.
        if (ActiveDocument.a.Exists(name.ToString()))
        {
            Log.DebugFormat(StringTable.dJg(), name, filePath);
            Licensing.J rg = ActiveDocument.a.Item(ref name).a;

            object missing = false;
            if (File.Exists(filePath))
                rg.InsertFile(filePath, ref Missing, ref missing, ref Missing, ref Missing);
            else
                rg.A = string.Empty;

            Log.Debug(StringTable.dJH());
        }
    }

    public void AddBookmarkText(CellRecord field, string filePath)
    {
        // The new entry sits at a collapsed range one position before field.A.a; for field.A.a =
        // 120, the range is 119 to 119. Its name is always StringTable.dJh(), and the file is
        // inserted through that name.
        object ack = field.A.a - 1;
        object range = ((Licensing.U) ActiveDocument).Range(ref ack, ref ack);
        ActiveDocument.a.Add(StringTable.dJh(),
                           ref range);
        InsertFileAtBookmark(StringTable.dJh(), filePath);
    }

    internal void FillRepeatingRows(IEventSource source, object bookmarkName, IHierarchyNode node)
    {
        // Returns at once when the name is missing. Rows are added only when rg.F.A is above zero
        // and node has errors, and each error node fills one new row.
        if (!ActiveDocument.a.Exists(bookmarkName.ToString()))
            return;

        Licensing.J rg = ActiveDocument.a.Item(ref bookmarkName).a;
        
        // Если не пустая закладка
        if (rg.F.A > 0)
        {
            if (node.HasErrors())
            {
                // Первый объект закладка (таблица)
                Licensing.K original = rg.F.Item(1);
                // Шапка таблицы
                string[] re = rg.A.Replace(StringTable.dJI(), StringTable.ao()).Split('\r');

                // The header texts come from rg.A with dJI() removed, split at '\r'; re must hold
                // at least length entries, since each column i is looked up as re[i].
                int length = original.a.A;

                foreach (IHierarchyNode nextVar in node.GetErrors())
                {
                    // Создаём новую строку
                    Licensing.K dst = rg.F.Add( ref Missing);
                    // Перебор колонок таблицы, формирование шапки
                    foreach (IRecordAccessor itemTable in nextVar.GetChildren())
                    {
                        // The key is OF() + node name + x() + record key + OG(), compared
                        // upper-cased with the header texts, so a header that is not upper-case
                        // never matches. The value goes to column i + 1 of the new row.
                        string key = StringTable.OF() + nextVar.GetName() + StringTable.x() +
                        itemTable.GetKey() + StringTable.OG();
                        for (int i = 0; i < length; i++)
                        {
                            if (re[i] == key.ToUpper())
                            {
                                dst.a.Item(1 + i).A.A = itemTable.GetData().ToString();
                            }
                        }
                    }

                    // Once source.Validate() returns true, the method returns at once, skipping
                    // the deletion of the original first row below.
                    if (source.Validate())
                        return;
                }

                // The original first row is deleted once every error node has its own row.
                original.Delete();
            }
        }
    }

    #endregion Процедуры работы с таблицами

    public void MergeXmlItems(XmlDocument document)
    {
        // UnkeyedItems must already be filled by GroupItems. Each item gets the result of
        // transforming document with its own template, and the item is removed afterwards whatever
        // happens.
        Log.Debug(StringTable.dJi());
        foreach (CellRecord bookMark in UnkeyedItems)
        {
            try
            {
                // This is plain concatenation, so TemplateDirectory must end with a separator; the
                // file name is the item token, upper-cased.
                string fileName = AppSettings2.Instance.TemplateDirectory + GetItemName(bookMark);
                Log.DebugFormat(StringTable.dJJ(), fileName);

                if (!File.Exists(fileName))
                {
                    // A missing template file skips only this bookmark; finally still runs for it.
                    continue;
                }

                // The transform output goes to a fresh temporary path, and AddBookmarkText then
                // inserts that file just before the item.
                string execPath = XmlReport.CreateTempPath(StringTable.bJd(), StringTable.bJd());
                XmlReport.TransformToFile(execPath, fileName, document);

                AddBookmarkText(bookMark, execPath);
                Log.DebugFormat(StringTable.dJj(), fileName);
            }
            catch (Exception ex)
            {
                Log.Error(StringTable.dJK(), ex);
                continue;
            }
            finally
            {
                // num is read before Delete; then the span from num - 2 to num is set to ao(). For
                // num = 50, that span is 48 to 50.
                int num = bookMark.A.a;
                bookMark.Delete();

                object range = num - 2;
                object end = num;

                ((Licensing.U) ActiveDocument).Range(ref range, ref end).A = StringTable.ao();
            }
        }
    }
}
