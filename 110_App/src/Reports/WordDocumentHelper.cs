/*
 * Drives Microsoft Word through COM to open, print, save under new names, merge and trim report
 * documents, and hands some conversions to the Documents and EfrsbMessageDialog helpers instead.
 * Most methods follow one pattern. They create a Word application object late-bound, open one
 * document, call members whose names are read from StringTable, then close the document in an
 * inner finally and quit the application in an outer finally, releasing each runtime callable
 * wrapper with Marshal.ReleaseComObject. Errors inside the document step are shown with
 * MessageDisplay.ShowExceptionMessage, while errors around it are logged and shown as a warning.
 * Failure is reported by an empty string, null or false, depending on the method.
 */
using GARTARO.DBHelpers;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;
using log4net;
using GARTARO.ActionLog;
using AmaCore;
using App.CreditorDemands;
using App.Resources;
using App.WebHost;
using Reporting2;
using Efrsb.Messages;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reports
{
    /// <summary>
    /// Класс, содержащий функции общего назначения.
    /// </summary>
    [ComVisible(true)]
    public class WordDocumentHelper
    {
        // лог
        private static ILog log = LogManager.GetLogger(typeof(WordDocumentHelper));

        // делегат функции, определяющей необходимость выполнения операции по её отмене
        public delegate bool CancelQuery();

        // делегат служебной функции отображения сообщения
        public delegate void ProgressReporter(string p0);


        /// <summary>
        /// Открывает документ в Word и возвращает полное имя файла.
        /// </summary>
        /// <param name="path">Содержит путь к файлу, который требуется открыть.</param>
        /// <param name="showProgress">Отображать ход работы.</param>
        /// <param name="transform">Преобразовать документ в файл targetPath и открыть его.</param>
        /// <returns>Полный путь к открытому файлу</returns>
        public static string ConvertDocument(string path, bool showProgress = false, bool hide = false, bool externalWord = false, bool processOnly = false, bool transform = false, string targetPath = "")
        {
            // All three flags must be true for Word automation to be skipped. In that case the
            // file goes to ProcessFile, whose result is discarded, and path is returned as it came
            // in. ProcessFile catches its own exceptions and returns an empty string, so the catch
            // below runs only if the call itself throws. When it does, a warning is shown and
            // control falls through to the Word path instead of returning.
            if (externalWord && hide && processOnly)
            {
                try
                {
                    ProcessFile(path);
                    return path;
                }
                catch (Exception ex)
                {
                    log.Error(StringTable.bjy(), ex);
                    MessageDisplay.ShowWarning(null, StringTable.bjZ());
                }
            }

            if (showProgress) ProgressDialog.LogMessage(StringTable.bjz());
            // Interaction.CreateObject takes a ProgID and a server name and creates the COM object
            // late-bound. Every later access goes through NewLateBinding by member names taken
            // from StringTable, so none of those names is checked at compile time.
            object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
            if (showProgress) ProgressDialog.LogMessage(StringTable.bKa());
            log.Debug(StringTable.bKB());
            try
            {
                // если объект Word не удалось создать, то выбрасываем исключение
                if (wordApplication is null) { throw new Exception(); }
                // Declared outside the inner try so that the inner finally can release it whatever
                // step fails. It stays null when the transform branch returns.
                object document = null;
                try
                {
                    // This is a two-level property set: LateGet fetches a sub-object of the
                    // application, and LateSetComplex assigns true to one of its properties. The
                    // application itself then gets false on another property.
                    NewLateBinding.LateSetComplex(NewLateBinding.LateGet(wordApplication, null, StringTable.bKb(), new object[0], null, null, null), null, StringTable.bKC(), new object[] { true }, null, null, false, true);
                    NewLateBinding.LateSet(wordApplication, null, StringTable.BTp(), new object[] { false }, null, null);
                    log.Debug(StringTable.bKc());
                    // The message includes a prefix string joined to the full source path, and it
                    // is shown only when showProgress is set.
                    if (showProgress) ProgressDialog.LogMessage(string.Format(StringTable.bKD(), StringTable.CachedString745() + path));
                    // With transform, the conversion is done by TryTransformPair, not by this Word
                    // instance. The result is opened with the shell default handler, and
                    // targetPath is returned only if TryTransformPair reported success;
                    // otherwise an empty string is returned.
                    if (transform)
                    {
                        // TryTransformPair logs and shows its own error dialog, so a failure needs
                        // no further report here. Both returns in this branch still pass through
                        // the finally blocks, which release the application wrapper without
                        // opening a document.
                        if (!TryTransformPair(path, targetPath)) return string.Empty;
                        Process.Start(targetPath);
                        return targetPath;
                    }

                    // открываем документ
                    document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path }, null, null, null);
                    log.Debug(StringTable.bKd());
                    NewLateBinding.LateSet(wordApplication, null, StringTable.KV(), new object[] { true }, null, null); // отображаем документ на экране
                    // Passes the maximized value of Word's window-state enum, so the window fills
                    // the screen before the next call on the application.
                    NewLateBinding.LateSet(wordApplication, null, StringTable.bKE(), new object[] { Word.WdWindowState.wdWindowStateMaximize }, null, null);
                    // A parameterless late-bound call on the application. Its result is ignored
                    // because the last argument asks NewLateBinding to ignore return values.
                    NewLateBinding.LateCall(wordApplication, null, StringTable.bKe(), new object[0], null, null, null, true);
                    try
                    {
                        // Calls a static member of Interaction by name, passing a property read
                        // from the opened document. Any exception is swallowed, so a failure here
                        // still leaves the document open and the method still returns path.
                        NewLateBinding.LateCall(null, typeof(Interaction), StringTable.bKF(), new object[] { NewLateBinding.LateGet(document, null, StringTable.TY(), new object[0], null, null, null) }, null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }
                    // The progress dialog is closed only on this success path. On every failure
                    // path the dialog stays as it was.
                    if (showProgress) CloseProgress();
                    return path;
                }
                catch (Exception ex)
                {
                    // An error while opening or showing the document is displayed to the user
                    // here, and the method then falls through to return an empty string.
                    MessageDisplay.ShowExceptionMessage(ex, null);
                }
                finally
                {
                    // Runs on every exit, including the returns above. Only the managed wrapper is
                    // released: the document is not closed and the application is not quit, so the
                    // user keeps the visible Word window.
                    if (document != null)
                    {
                        Marshal.ReleaseComObject(document);
                    }

                    document = null;
                }
            }
            catch (Exception ex)
            {
                // Reached when the application object is null or an exception escapes the inner
                // handler. The error is logged and a generic warning is shown.
                log.Error(StringTable.bKf(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
            finally
            {
                // As with the document, only the wrapper is released and no quit call is made. A
                // Word instance that was made visible above therefore keeps running.
                if (wordApplication != null)
                {
                    Marshal.ReleaseComObject(wordApplication);
                    wordApplication = null;
                }
            }
            // An empty string signals failure from ConvertDocument. Most of the save methods below
            // use null instead, so callers must check the right value.
            return string.Empty;
        }

        public static string ProcessFile(string path)
        {
            try
            {
                // The path is handed to Documents.B, and the string returned by A(true) becomes
                // this method's result. Any exception is logged, shown to the user and turned into
                // an empty string.
                Documents.B processor = new Documents.B(path);
                return processor.A(true);
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKg(), ex);
                MessageDisplay.ShowExceptionMessage(ex, null);
                return string.Empty;
            }
        }

        public static string ProcessFileQuietly(string path)
        {
            try
            {
                // Differs from ProcessFile only in passing false to A and in the log message. An
                // exception is still shown to the user through MessageDisplay.
                Documents.B processor = new Documents.B(path);
                return processor.A(false);
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKH(), ex);
                MessageDisplay.ShowExceptionMessage(ex, null);
                return string.Empty;
            }
        }

        public static bool TryTransformPair(string sourcePath, string targetPath)
        {
            try
            {
                // Turns the outcome of Documents.A.tdw into a bool: true if it returns, false
                // after logging and showing a dialog if it throws. The same message string is used
                // by the other Try methods below.
                Documents.A.tdw(sourcePath, targetPath);
                return true;
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKh(), ex);
                MessageDisplay.ShowExceptionDialog(StringTable.bKh(), ex, null);
                return false;
            }
        }

        public static bool TryApplyToDocument(string sourcePath, string targetPath, Word.Application application)
        {
            try
            {
                // The Word application is supplied and owned by the caller. It is neither created,
                // quit nor released here, so the caller must clean it up on both outcomes.
                EfrsbMessageDialog.ViewSettings.AdditionalDataInfo.adjv(sourcePath, targetPath, application);
                return true;
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKh(), ex);
                MessageDisplay.ShowExceptionDialog(StringTable.bKh(), ex, null);
                return false;
            }
        }

        /// <summary>Сохраняет указанные документы по указанным путям.</summary>
        /// <param name="paths">Словарь, в котором ключи - пути к исходным файлам, а значения - пути, по которым нужно сохранить результат. Существующие файлы будут перезаписаны без уведомления!</param>
        public static bool TryTransformAll(IDictionary<string, string> paths, Documents.A.ffa callback = null, Documents.A.a handler = null)
        {
            try
            {
                // Uses the dictionary overload of tdw, with the optional callback and handler
                // passed through unchanged, including null. Any exception that escapes tdw makes
                // the whole call return false, even if some pairs were already written.
                Documents.A.tdw(paths, callback, handler);
                return true;
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKh(), ex);
                MessageDisplay.ShowExceptionDialog(StringTable.bKh(), ex, null);
                return false;
            }
        }

        public static void RunOperation(string sourcePath, string targetPath)
        {
            // Unlike its neighbours, this method has no try/catch. Exceptions from the constructor
            // or from C reach the caller unhandled.
            Documents.a operation = new Documents.a(sourcePath, targetPath);
            operation.C();
        }

        /// <summary>
        /// Has the same signature as CancelQuery but is a separate delegate type. ProcessBatch
        /// takes this type and PrintDocument takes CancelQuery, so a variable of one type cannot be
        /// passed to the other without wrapping it in a new delegate.
        /// </summary>
        public delegate bool CancelPredicate();

        public static void PrintDocument(string path, IWin32Window owner = null, bool showProgress = false, CancelQuery cancelQuery = null)
        {
            try
            {
                // PrintDocument works in this order: create Word, open the file, save a copy
                // beside it, ask the user for a printer, then print-related calls on the document.
                // The caller's cancelQuery is checked three times, at fixed points, before the
                // dialog appears.
                if (showProgress) ProgressDialog.LogMessage(StringTable.bjz());
                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                if (showProgress) ProgressDialog.LogMessage(StringTable.bKa());
                // The null check comes after the progress messages. The exception it throws is
                // caught only by the outermost catch, which logs it and shows the generic warning.
                if (wordApplication is null) { throw new Exception(); }
                try
                {
                    // This first cancellation check sits outside the try that owns the document.
                    // Its OperationCanceledException is therefore caught by the catch paired with
                    // this try, which only logs it, and the application is still quit in the
                    // finally.
                    if (cancelQuery != null && cancelQuery()) { throw new OperationCanceledException(); }
                    object document = null;
                    try
                    {
                        log.Debug(StringTable.bKI());
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKi());
                        try
                        {
                            // The ten values are matched one by one with the ten names in the
                            // second array and passed as named arguments. Among them is the
                            // web-page open format and a left-to-right view direction.
                            document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path, false, true, false, true, false, false, true, Word.WdDocumentViewDirection.wdDocumentViewLtr, Word.WdOpenFormat.wdOpenFormatWebPages }, new[] { StringTable.bKJ(), StringTable.bKj(), StringTable.Kz(), StringTable.bKK(), StringTable.bKk(), StringTable.KV(), StringTable.bKL(), StringTable.bKl(), StringTable.bKM(), StringTable.bKm() }, null, null);
                        }
                        catch (Exception)
                        {
                            // If the open with named arguments throws for any reason, the file is
                            // opened again with only its path. A failure of this second attempt
                            // goes to the catch below.
                            document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path }, null, null, null);
                        }
                        log.Debug(StringTable.bKd());
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKN());
                        // The second cancellation check, made after the file is open and before
                        // any file is written.
                        if (cancelQuery != null && cancelQuery()) { throw new OperationCanceledException(); }
                        // The copy keeps the source folder and base name and gets a suffix from
                        // StringTable. For example, "C:\r\a.docx" becomes the folder "C:\r" joined
                        // with "a" plus that suffix.
                        string savePath = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + StringTable.TS());
                        log.Debug(StringTable.bKn());
                        // Unlike the surrounding messages, this one is written to the progress
                        // dialog even when showProgress is false.
                        ProgressDialog.LogMessage(string.Format(StringTable.bKO(), savePath));
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKo());

                        // Saves the open document to savePath in Word's document format
                        // (wdFormatDocument).
                        NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { savePath, Word.WdSaveFormat.wdFormatDocument }, null, null, null, true);
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKp());
                        log.Debug(StringTable.bKQ());
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKq());
                        // The last cancellation check. Once the print dialog is on screen, the
                        // operation can no longer be cancelled through cancelQuery.
                        if (cancelQuery != null && cancelQuery()) { throw new OperationCanceledException(); }
                        // The progress window is hidden before the modal PrintDialog is shown over
                        // owner.
                        if (showProgress) ProgressDialog.HideCurrent();
                        PrintDialog printDialog = new PrintDialog();
                        // If the user does not confirm the dialog, nothing is printed. Control
                        // leaves the try normally, and the finally blocks close the document and
                        // quit Word.
                        if (printDialog.ShowDialog(owner) == DialogResult.OK)
                        {
                            // Calls a member of an application sub-object with the chosen printer
                            // name and the value 1, passed as two named arguments.
                            NewLateBinding.LateCall(NewLateBinding.LateGet(wordApplication, null, StringTable.bKR(), new object[0], null, null, null), null, StringTable.bKr(), new object[] { printDialog.PrinterSettings.PrinterName, 1 }, new[] { StringTable.bKS(), StringTable.bKs() }, null, null, true);

                            NewLateBinding.LateCall(document, null, StringTable.bKe(), new object[0], null, null, null, true);
                            log.Debug(StringTable.bKT());
                            NewLateBinding.LateCall(document, null, StringTable.bKt(), new object[0], null, null, null, true);
                            // This return still runs both finally blocks, so the document is
                            // closed and Word is quit right after the calls above.
                            return;
                        }
                    }
                    catch (Exception ex) when (!(ex is OperationCanceledException))
                    {
                        // The exception filter keeps cancellation out of this catch, so a cancel
                        // is not shown as an error. It reaches the next catch and is only logged
                        // at debug level.
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    catch (OperationCanceledException)
                    {
                        log.Debug(StringTable.bKU());
                    }
                    finally
                    {
                        try
                        {
                            // Any failure of the close call is ignored, so the wrapper release and
                            // the application quit below still run even when the document never
                            // opened.
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }

                        document = null;
                    }
                }
                catch (OperationCanceledException)
                {
                    log.Debug(StringTable.bKU());
                }
                finally
                {
                    try
                    {
                        // The quit call is wrapped the same way. The wrapper is released even if
                        // Word has already gone away.
                        NewLateBinding.LateCall(wordApplication, null, StringTable.BuG(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    if (wordApplication != null)
                    {
                        Marshal.ReleaseComObject(wordApplication);
                    }

                    wordApplication = null;
                }
            }
            catch (Exception ex)
            {
                // Catches a null application object and anything not handled by the inner layers.
                // Cancellations never get this far, because both inner levels catch them first.
                log.Error(StringTable.bKu(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
        }

        private static void CloseProgress()
        {
            // A private wrapper called only from ConvertDocument's success path.
            ProgressDialog.CloseCurrent();
        }

        /// <summary>
        /// Печатает документ.
        /// </summary>
        /// <param name="path">Полное имя файла</param>
        public static void OpenAndClose(string path)
        {
            // Uses a different ProgID string, and a different collection member for opening, than
            // the other methods. Creation happens before the try, so an exception from
            // CreateObject is not caught by this method.
            object application = Interaction.CreateObject(StringTable.bKV(), StringTable.ao());
            object document = null;

            try
            {
                // если не удалось создать, то выбрасываем исключение
                if (application is null) { throw new Exception(); }

                try
                {
                    // открываем файл
                    document = NewLateBinding.LateGet(NewLateBinding.LateGet(application, null, StringTable.BTP(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path }, null, null, null);

                    // Sets the same application property to true that ConvertDocument sets before
                    // showing its document. Afterwards a parameterless call is made on the
                    // document.
                    NewLateBinding.LateSet(application, null, StringTable.KV(), new object[] { true }, null, null);
                    // печатаем
                    NewLateBinding.LateCall(document, null, StringTable.bKe(), new object[0], null, null, null, true);
                }
                catch (Exception ex)
                {
                    MessageDisplay.ShowExceptionMessage(ex, null);
                }
                finally
                {
                    if (document != null)
                    {
                        Marshal.ReleaseComObject(document);
                    }
                    document = null;
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKv(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKW());
            }
            finally
            {
                // Only the application wrapper is released; no quit call is made, so the Word
                // instance that was made visible stays running for the user.
                Marshal.ReleaseComObject(application);
                application = null;
            }
        }

        /// <summary>
        /// Сохраняет указанные в коллекции документы Word, чьи пути записаны в ключах,
        /// по путям, указанным в значениях коллекции
        /// </summary>
        /// <param name="paths">Коллекция пар, в которых ключи - полные пути к файлам Word, значения - пути,
        /// по которым нужно сохранить документы.</param>
        /// <param name="verbose">Выводить сообщения о ходе работы, если делегат сообщения не задан.</param>
        /// <param name="isCancelled">Делегат, проверяющий, не отменил ли пользователь операцию.</param>
        /// <param name="report">Делегат функции сообщения, на вход которой даётся строка, описывающая текущий шаг работы
        /// алгоритма</param>
        public static void ProcessBatch(IDictionary<string, string> paths, bool verbose = false, CancelPredicate isCancelled = null, ProgressReporter report = null)
        {
            try
            {
                // Both defaults make the delegates non-null, so the code below calls isCancelled
                // and report without checking them. The default for isCancelled never cancels.
                if (isCancelled is null)
                { // проверка: установлен ли делегат функции проверки на желание пользователя оборвать цикл
                    isCancelled = () => false; // заглушка
                }

                if (report is null)
                {
                    // The default reporter respects verbose. When the caller supplies its own
                    // report, verbose has no effect at all.
                    report = message => { if (verbose) ProgressDialog.LogMessage(message); }; // заглушка
                }
                report(StringTable.bjz());
                // Word is created before the null check, so two messages are reported even when
                // creation has yielded no object.
                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                report(StringTable.bKa());

                report(StringTable.bKi());
                // если не удалось создать, то выбрасываем исключение
                if (wordApplication is null) { throw new Exception(); }
                // Sets a property on an application sub-object to false, once for the whole batch,
                // before any document is opened.
                NewLateBinding.LateSetComplex(NewLateBinding.LateGet(wordApplication, null, StringTable.bKw(), new object[0], null, null, null), null, StringTable.bKj(), new object[] { false }, null, null, false, true);

                try
                {
                    object document = null;
                    try
                    {
                        // Pairs are processed in the dictionary's enumeration order. The catch
                        // sits outside the foreach, so an exception on any pair ends the batch and
                        // the remaining pairs are skipped.
                        foreach (KeyValuePair<string, string> keyValuePair in paths)
                        {
                            // открываем документ ворд
                            string text = keyValuePair.Key;
                            // document is overwritten on each pass, and earlier documents are not
                            // closed inside the loop. They stay open in this Word instance until
                            // the quit call in the outer finally.
                            document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { text }, null, null, null);
                            report(StringTable.bKN());
                            // Path.Combine with one argument returns it unchanged, so name is just
                            // the target's base name plus the suffix and appears only in messages.
                            // For example, a Value of "D:\out\x.docx" gives "x" followed by the
                            // suffix. The save itself uses Value exactly as given.
                            string name = Path.Combine(Path.GetFileNameWithoutExtension(keyValuePair.Value) + StringTable.TS());
                            report(StringTable.bKX() + name + StringTable.bKx());

                            NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { keyValuePair.Value, Word.WdSaveFormat.wdFormatDocument }, null, null, null, true);
                            // Cancellation is checked after the save, so the current pair is
                            // always written. On cancel, only the completion message for that pair
                            // is skipped.
                            if (isCancelled()) break;

                            report(StringTable.bKY() + name);
                        }
                    }
                    catch (Exception ex)
                    {
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    finally
                    {
                        // Runs whether the loop finished, broke on cancel or failed. Only the
                        // document held in the variable at this point is closed and released here.
                        report(StringTable.bKy());
                        try
                        {
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }

                        document = null;
                        report(StringTable.bKZ());
                    }
                }
                finally
                {
                    // Quits Word even after the inner catch has handled an error, then reports the
                    // final message.
                    report(StringTable.bKz());
                    try
                    {
                        // закрываем Word
                        NewLateBinding.LateCall(wordApplication, null, StringTable.BuG(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    if (wordApplication != null)
                    {
                        Marshal.ReleaseComObject(wordApplication);
                    }

                    wordApplication = null;

                    report(StringTable.bkA());
                }
            }
            catch (Exception ex)
            {
                // Catches errors raised outside the inner blocks, such as a null application
                // object or a failure of the property set before the loop.
                log.Error(StringTable.bKu(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
        }

        /// <summary>
        /// Возвращает полное имя файла, полученного сохранением указанного файла Word.
        /// </summary>
        /// <param name="path">Полный путь к файлу.</param>
        /// <param name="showProgress">Если True, то отображать ход работы.</param>
        /// <param name="disableTableAutoFit">Отключить автоподбор размеров таблиц документа.</param>
        public static string ExportPdf(string path, bool showProgress = false, bool disableTableAutoFit = false)
        {
            try
            {
                // When this configuration flag is set, the input path is returned unchanged,
                // without starting Word or writing any file.
                if (AppConfig.k().UseMailSsl) { return path; }
                if (showProgress) ProgressDialog.LogMessage(StringTable.bjz());

                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                if (showProgress) ProgressDialog.LogMessage(StringTable.bKa());

                if (showProgress) ProgressDialog.LogMessage(StringTable.bKi());
                // если объект Word не удалось создать, то выбрасываем исключение
                if (wordApplication is null) { throw new Exception(); }
                try
                {
                    object document = null;
                    try
                    {
                        // открываем документ
                        object documents = NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null);
                        // In Visual Basic late binding, named arguments come first in the argument
                        // array. So false is bound to the one name in the names array, and path is
                        // passed by position.
                        document = NewLateBinding.LateGet(documents, null, StringTable.aLR(), new object[] { false, path }, new[] { StringTable.bKj() }, null, null);

                        // конвертируем
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKN());

                        // если сказано про таблицы — отключаем!
                        if (disableTableAutoFit)
                        {
                            // The late-bound document is cast to the early-bound Word.Document
                            // interface, so the Tables loop and AllowAutoFit are compiled calls.
                            // Each table then has automatic fitting turned off before the save.
                            Word.Document wordDocument = (Word.Document)document;
                            foreach (Word.Table item in wordDocument.Tables)
                            {
                                item.AllowAutoFit = false;
                            }
                        }

                        // Built the same way as in PrintDocument: same folder, same base name,
                        // suffix from StringTable. The result is then saved in wdFormatDocument.
                        string savePath = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + StringTable.TS());

                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKo());
                        NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { savePath, Word.WdSaveFormat.wdFormatDocument }, null, null, null, true);
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bka());
                        // The return runs both finally blocks first. The caller gets savePath only
                        // after the document has been closed and Word quit.
                        return savePath;
                    }
                    catch (Exception ex)
                    {
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    finally
                    {
                        // The inner finally closes and releases the document before the outer
                        // finally quits the application. The nesting ensures the document is
                        // always closed before Word itself is told to quit.
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKy());
                        try
                        {
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }

                        document = null;
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKZ());
                    }
                }
                finally
                {
                    if (showProgress) ProgressDialog.LogMessage(StringTable.bKz());
                    try
                    {
                        NewLateBinding.LateCall(wordApplication, null, StringTable.BuG(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    if (wordApplication != null)
                    {
                        Marshal.ReleaseComObject(wordApplication);
                    }

                    wordApplication = null;
                    if (showProgress) ProgressDialog.LogMessage(StringTable.bkA());
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKu(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
            // Null means a handled failure. When the configuration flag is set, the input path is
            // returned instead.
            return null;
        }

        public static string ExportPdfWithApp(string path, bool showProgress = false, bool disableTableAutoFit = false, object wordApplication = null)
        {
            try
            {
                if (AppConfig.k().UseMailSsl) { return path; }
                if (showProgress) ProgressDialog.LogMessage(StringTable.bjz());

                // A caller-supplied application is used as it is. Only when the parameter is null
                // is a new instance created, and only that instance is quit and released at the
                // end.
                object application = wordApplication ?? Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                if (showProgress) ProgressDialog.LogMessage(StringTable.bKa());
                if (showProgress) ProgressDialog.LogMessage(StringTable.bKi());
                // если объект Word не удалось создать, то выбрасываем исключение
                if (application is null) { throw new Exception(); }
                try
                {
                    object document = null;
                    try
                    {
                        // открываем документ
                        object documents = NewLateBinding.LateGet(application, null, StringTable.BLv(), new object[0], null, null, null);
                        // Opens with the same leading named false argument as ExportPdf, on
                        // whichever application instance was chosen above.
                        document = NewLateBinding.LateGet(documents, null, StringTable.aLR(), new object[] { false, path }, new[] { StringTable.bKj() }, null, null);

                        // конвертируем
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKN());

                        // если сказано про таблицы — отключаем!
                        if (disableTableAutoFit)
                        {
                            Word.Document wordDocument = (Word.Document)document;
                            foreach (Word.Table item in wordDocument.Tables)
                            {
                                item.AllowAutoFit = false;
                            }
                        }

                        string savePath = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + StringTable.TS());

                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKo());
                        NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { savePath, Word.WdSaveFormat.wdFormatDocument }, null, null, null, true);
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bka());
                        return savePath;
                    }
                    catch (Exception ex)
                    {
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    finally
                    {
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKy());
                        try
                        {
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }

                        document = null;
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKZ());
                    }
                }
                finally
                {
                    // The test is on the parameter, not on the local variable. An instance passed
                    // in by the caller is left running with its reference intact, so the caller
                    // can reuse it for further files.
                    if (wordApplication is null)
                    {
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bKz());
                        try
                        {
                            NewLateBinding.LateCall(application, null, StringTable.BuG(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (application != null)
                        {
                            Marshal.ReleaseComObject(application);
                        }

                        application = null;
                        if (showProgress) ProgressDialog.LogMessage(StringTable.bkA());
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKu(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
            return null;
        }

        /// <summary>
        /// Возвращает полное имя файла, полученного сохранением указанного документа Word в уже запущенном приложении.
        /// </summary>
        /// <param name="path">Полный путь к файлу</param>
        /// <param name="wordApplication">Объект приложения Word.</param>
        /// <param name="showProgress">Логический признак, указывающий на необходимость вывода информационных сообщений</param>
        /// <returns>Сохранённый файл</returns>
        public static string ExportPdfFromDocument(string path, object wordApplication, bool showProgress = false, bool disableTableAutoFit = false)
        {
            try
            {
                // Always works on the caller's application and never creates one. A null
                // application raises an exception that is caught below and only logged.
                if (AppConfig.k().UseMailSsl) { return path; }
                if (showProgress) ProgressDialog.LogMessage(StringTable.bjz());
                if (showProgress) ProgressDialog.LogMessage(StringTable.bKa());

                if (showProgress) ProgressDialog.LogMessage(StringTable.bKi());
                // если объект Word не задан, то выбрасываем исключение
                if (wordApplication is null) { throw new Exception(); }
                object document = null;
                try
                {
                    // открываем документ
                    object documents = NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null);
                    // Opens with the path alone, without the named false argument that ExportPdf
                    // and ExportPdfWithApp pass.
                    document = NewLateBinding.LateGet(documents, null, StringTable.aLR(), new object[] { path }, null, null, null);

                    // конвертируем
                    if (showProgress) ProgressDialog.LogMessage(StringTable.bKN());

                    // если сказано про таблицы — отключаем!
                    if (disableTableAutoFit)
                    {
                        Word.Document wordDocument = (Word.Document)document;
                        foreach (Word.Table item in wordDocument.Tables)
                        {
                            item.AllowAutoFit = false;
                        }
                    }

                    string savePath = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + StringTable.TS());

                    if (showProgress) ProgressDialog.LogMessage(StringTable.bKo());
                    NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { savePath, Word.WdSaveFormat.wdFormatDocument }, null, null, null, true);
                    if (showProgress) ProgressDialog.LogMessage(StringTable.bka());
                    return savePath;
                }
                catch (Exception ex)
                {
                    MessageDisplay.ShowExceptionMessage(ex, null);
                }
                finally
                {
                    // Only the document is closed and released. The application belongs to the
                    // caller and is neither quit nor released here.
                    if (showProgress) ProgressDialog.LogMessage(StringTable.bKy());
                    try
                    {
                        NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    if (document != null)
                    {
                        Marshal.ReleaseComObject(document);
                    }

                    document = null;

                    if (showProgress) ProgressDialog.LogMessage(StringTable.bKZ());
                }
            }
            catch (Exception ex)
            {
                // Unlike the other export methods, this outer catch only logs and shows no
                // warning. The method then returns null.
                log.Error(StringTable.bKu(), ex);
            }
            return null;
        }

        /// <summary>
        /// Сохраняет документ в другом формате. Полезна для конвертации документов в другие форматы.
        /// </summary>
        /// <param name="path">Полный путь к файлу.</param>
        /// <returns>Возвращает полное имя созданного файла.</returns>
        public static string ConvertToPdf(string path)
        {
            // объект приложения
            ProjectGroupUserRoleDataSet wordApplication = null;
            // объект документа
            RoleDataSet wordDocument = null;
            // ConvertToPdf uses early binding: the COM type comes from a CLSID string, the
            // instance is created with Activator.CreateInstance, and calls go through the
            // ProjectGroupUserRoleDataSet, RoleDataSet, IWordDocument and IWordApplication
            // interfaces instead of NewLateBinding.
            try
            {
                // создаём класс вручную, без привязки
                wordApplication = (ProjectGroupUserRoleDataSet)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid(StringTable.BkZ())));
                // невидимый вордовский
                wordApplication.Visible = false;
                // Reads the document collection from the instance, which has just been made
                // invisible.
                IDocumentCollection documents = wordApplication.Documents;

                // открываем документ для чтения
                object argFileName = path;
                // Open takes every parameter by ref, so each optional one needs its own object
                // variable set to Type.Missing. That leaves every parameter except the file name
                // at its default.
                object missing1 = Type.Missing;
                object missing2 = Type.Missing;
                object missing3 = Type.Missing;
                object missing4 = Type.Missing;
                object missing5 = Type.Missing;
                object missing6 = Type.Missing;
                object missing7 = Type.Missing;
                object missing8 = Type.Missing;
                object missing9 = Type.Missing;
                object missing10 = Type.Missing;
                object missing11 = Type.Missing;
                object missing12 = Type.Missing;
                object missing13 = Type.Missing;
                object missing14 = Type.Missing;
                object missing15 = Type.Missing;
                wordDocument = documents.Open(ref argFileName, ref missing1, ref missing2, ref missing3, ref missing4, ref missing5, ref missing6, ref missing7, ref missing8, ref missing9, ref missing10, ref missing11, ref missing12, ref missing13, ref missing14, ref missing15);

                // Because the file name was passed by ref, it is read back from the argument after
                // the call and converted to a string before the new name is built.
                path = Conversions.ToString(argFileName);
                // Path.ChangeExtension replaces everything after the last dot in the file name.
                // For example, "C:\r\a.docx" with extension e becomes "C:\r\a.e", and a path with
                // no extension simply gets one added.
                string text = Path.ChangeExtension(path, StringTable.bkB());
                object argFileName2 = text;
                // The save format is SaveFormat.XmlAlias, passed boxed and by ref like the other
                // arguments.
                object argFormat = SaveFormat.XmlAlias;
                object missing16 = Type.Missing;
                object missing17 = Type.Missing;
                object missing18 = Type.Missing;
                object missing19 = Type.Missing;
                object missing20 = Type.Missing;
                object missing21 = Type.Missing;
                object missing22 = Type.Missing;
                object missing23 = Type.Missing;
                object missing24 = Type.Missing;
                object missing25 = Type.Missing;
                object missing26 = Type.Missing;
                object missing27 = Type.Missing;
                object missing28 = Type.Missing;
                object missing29 = Type.Missing;
                object missing30 = Type.Missing;
                ((IWordDocument)wordDocument).SaveAs2(ref argFileName2, ref argFormat, ref missing16, ref missing17, ref missing18, ref missing19, ref missing20, ref missing21, ref missing22, ref missing23, ref missing24, ref missing25, ref missing26, ref missing27, ref missing28, ref missing29, ref missing30);
                // Read back from the ref argument the same way as after Open, then returned after
                // the finally block has run.
                text = Conversions.ToString(argFileName2);
                return text;
            }
            catch (Exception ex)
            {
                // On failure the exception is shown and the method returns null, after the finally
                // block has closed whatever was opened.
                MessageDisplay.ShowExceptionMessage(ex, null);
            }
            finally
            {
                // закрываем документ
                if (wordDocument != null)
                {
                    // Close gets three Type.Missing arguments, so each of its parameters takes its
                    // default. It runs only if the document was actually opened.
                    object argSaveChanges = Type.Missing;
                    object missing31 = Type.Missing;
                    object missing32 = Type.Missing;
                    ((IWordDocument)wordDocument).Close(ref argSaveChanges, ref missing31, ref missing32);
                    Marshal.ReleaseComObject(wordDocument);
                }
                // закрываем приложение
                if (wordApplication != null)
                {
                    // Quit is called through the IWordApplication cast, also with all parameters
                    // left at their defaults, and then the wrapper is released.
                    object argSaveChanges2 = Type.Missing;
                    object missing33 = Type.Missing;
                    object missing34 = Type.Missing;
                    ((IWordApplication)wordApplication).Quit(ref argSaveChanges2, ref missing33, ref missing34);
                    Marshal.ReleaseComObject(wordApplication);
                }
            }
            // Reached only after a caught exception. The success path returns from inside the try.
            return null;

        }

        /// <summary>
        /// Открывает документ и сохраняет его по указанному пути в формате отфильтрованного HTML.
        /// </summary>
        /// <param name="path">Полный путь к исходному документу.</param>
        /// <param name="targetPath">Полный путь к создаваемому файлу.</param>
        public static string ReplaceAndSave(string path, string targetPath)
        {
            try
            {
                // Follows the standard pattern: create Word, open path, save, then close and quit
                // in nested finally blocks.
                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                if (wordApplication is null) { throw new Exception(); }

                try
                {
                    object document = null;
                    try
                    {
                        document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path }, null, null, null);

                        // Saves to targetPath exactly as given, in Word's filtered HTML format,
                        // and returns that same path. On failure the method returns null.
                        NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { targetPath, Word.WdSaveFormat.wdFormatFilteredHTML }, null, null, null, true);
                        return targetPath;
                    }
                    catch (Exception ex)
                    {
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    finally
                    {
                        try
                        {
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }

                        document = null;
                    }
                }
                finally
                {
                    try
                    {
                        NewLateBinding.LateCall(wordApplication, null, StringTable.BuG(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    if (wordApplication != null)
                    {
                        Marshal.ReleaseComObject(wordApplication);
                    }

                    wordApplication = null;
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKu(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
            return null;
        }

        /// <summary>
        /// Объединяет документы из списка в один документ, разделяя их разрывами страниц,
        /// и сохраняет результат рядом с указанным файлом.
        /// </summary>
        /// <param name="path">Полный путь к файлу, рядом с которым сохраняется результат.</param>
        /// <param name="paths">Список объединяемых файлов.</param>
        /// <returns>Возвращает полное имя полученного файла.</returns>
        public static string MergeDocuments(string path, ArrayList paths)
        {
            try
            {
                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                if (wordApplication is null) { throw new Exception(); }

                try
                {
                    object document = null;
                    try
                    {
                        // With at least one path, the first file is passed to a collection member.
                        // Otherwise the same member is called with no arguments.
                        if (paths.Count > 0)
                        {
                            document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.BBf(), new object[] { paths[0] }, null, null, null);
                        }
                        else
                        {
                            document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.BBf(), new object[0], null, null, null);
                        }

                        // объединяем остальные файлы
                        int last = checked(paths.Count - 1);
                        // Appends each remaining file in list order through three calls on an
                        // application sub-object: move to the end of the story, insert a page
                        // break, insert the file. With three paths, last is 2, so paths[1] and
                        // paths[2] are added after two page breaks. With zero or one path, last is
                        // at most 0 and the loop does not run.
                        for (int index = 1; index <= last; index = checked(index + 1))
                        {
                            // переходим в конец файла
                            NewLateBinding.LateCall(NewLateBinding.LateGet(wordApplication, null, StringTable.bkb(), new object[0], null, null, null), null, StringTable.bkC(), new object[] { Word.WdUnits.wdStory }, null, null, null, true);

                            // добавляем разрыв страницы
                            NewLateBinding.LateCall(NewLateBinding.LateGet(wordApplication, null, StringTable.bkb(), new object[0], null, null, null), null, StringTable.bkc(), new object[] { Word.WdBreakType.wdPageBreak }, null, null, null, true);
                            // вставляем следующий документ!!!
                            NewLateBinding.LateCall(NewLateBinding.LateGet(wordApplication, null, StringTable.bkb(), new object[0], null, null, null), null, StringTable.bkD(), new object[] { paths[index] }, null, null, null, true);

                        }

                        // The result is saved beside path, not beside any merged file, with the
                        // same suffix the export methods use.
                        string text = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + StringTable.TS());
                        NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { text, Word.WdSaveFormat.wdFormatDocument }, null, null, null, true);
                        return text;
                    }
                    catch (Exception ex)
                    {
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    finally
                    {
                        try
                        {
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }

                        document = null;
                    }
                }
                finally
                {
                    try
                    {
                        NewLateBinding.LateCall(wordApplication, null, StringTable.BuG(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    if (wordApplication != null)
                    {
                        Marshal.ReleaseComObject(wordApplication);
                    }

                    wordApplication = null;
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bKu(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKG());
            }
            return null;
        }

        /// <summary>
        /// Сохраняет копию документа под новым именем, при необходимости в указанном формате.
        /// </summary>
        /// <returns>Возвращает полное имя созданного файла.</returns>
        public static string SaveNumberedCopy(string path, int format = 0)
        {
            try
            {
                // Uses the same alternate ProgID and collection member as OpenAndClose, but
                // follows the standard close-and-quit pattern.
                object application = Interaction.CreateObject(StringTable.bKV(), StringTable.ao());
                if (application is null) { throw new Exception(); }

                try
                {
                    object document = null;
                    try
                    {
                        document = NewLateBinding.LateGet(NewLateBinding.LateGet(application, null, StringTable.BTP(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path }, null, null, null);

                        // The copy keeps the folder and base name of path and takes a different
                        // StringTable suffix from the one the export methods use.
                        string text = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + StringTable.bkd());
                        // A format of 0 means no format argument is passed, so the save uses
                        // Word's choice for that name. Any other integer is passed through as the
                        // save format.
                        if (format == 0)
                        {
                            NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { text }, null, null, null, true);
                        }
                        else
                        {
                            NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { text, format }, null, null, null, true);
                        }
                        return text;
                    }
                    catch (Exception ex)
                    {
                        MessageDisplay.ShowExceptionMessage(ex, null);
                    }
                    finally
                    {
                        try
                        {
                            NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true);
                        }
                        catch (Exception)
                        {
                        }

                        if (document != null)
                        {
                            Marshal.ReleaseComObject(document);
                        }
                        document = null;
                    }
                }
                finally
                {
                    try
                    {
                        NewLateBinding.LateCall(application, null, StringTable.BuG(), new object[0], null, null, null, true);
                    }
                    catch (Exception)
                    {
                    }

                    // The application wrapper is released without a null check.
                    Marshal.ReleaseComObject(application);
                    application = null;
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bkE(), ex);
                MessageDisplay.ShowWarning(null, StringTable.bKW());
            }
            return null;
        }

        /// <summary>
        /// Has an empty body, so calling it has no effect.
        /// </summary>
        public static void DoNothing(string path)
        {
        }

        /// <summary>
        /// Сохраняет документ в PDF по указанному пути, сокращая имя файла, если путь слишком длинный.
        /// </summary>
        /// <param name="targetPath">Полный путь к создаваемому файлу.</param>
        /// <param name="sourcePath">Путь к исходному документу.</param>
        public static void SaveWithShortName(string targetPath, string sourcePath)
        {
            // Word is opened with the same ten named arguments as in PrintDocument. Neither the
            // document nor the application is closed, quit or released in this method.
            try
            {
                // невидимое приложение
                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                if (wordApplication is null) { throw new Exception(); }
                // документ
                object document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { sourcePath, false, true, false, true, false, false, true, Word.WdDocumentViewDirection.wdDocumentViewLtr, Word.WdOpenFormat.wdOpenFormatWebPages }, new[] { StringTable.bKJ(), StringTable.bKj(), StringTable.Kz(), StringTable.bKK(), StringTable.bKk(), StringTable.KV(), StringTable.bKL(), StringTable.bKl(), StringTable.bKM(), StringTable.bKm() }, null, null);

                // работаем с именем файла и папкой, чтобы не было ошибки с длиной пути
                if (targetPath.Length > 255)
                {
                    // сохраняем имя файла
                    string fileName = Path.GetFileName(targetPath);
                    // сохраняем папку
                    string directory = Strings.Left(targetPath, checked(targetPath.Length - fileName.Length));
                    // уменьшаем до предела длину имени файла
                    int excess = checked(fileName.Length + directory.Length - 249);
                    // excess is fileName.Length + directory.Length - 249, which equals
                    // targetPath.Length - 249. For example, a 260-character path with a
                    // 40-character file name gives excess 11, so the base name is cut to 29
                    // characters before the suffix is added. If excess is larger than the file
                    // name itself, a PathTooLongException is thrown instead.
                    if (excess <= fileName.Length)
                    {
                        // Strings.Left returns the whole string when the requested length is
                        // longer than it. A base name already shorter than the limit is therefore
                        // kept as it is.
                        fileName = Strings.Left(Path.GetFileNameWithoutExtension(fileName), checked(fileName.Length - excess));
                        fileName += StringTable.BLU();
                        // directory is the left part of targetPath up to the file name, so it
                        // still ends with its separator when joined to the shortened name.
                        targetPath = Path.Combine(directory, fileName);

                        // сохраняем
                        NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { targetPath, Word.WdSaveFormat.wdFormatPDF }, null, null, null, true);
                    }
                    else
                    {
                        // Thrown when shortening the name alone cannot bring the path under the
                        // limit. It is caught just below.
                        throw new PathTooLongException();
                    }
                }
                else
                {
                    // сохраняем
                    NewLateBinding.LateCall(document, null, StringTable.bKP(), new object[] { targetPath, Word.WdSaveFormat.wdFormatPDF }, null, null, null, true);
                }
            }
            catch (PathTooLongException ex)
            {
                // Any PathTooLongException, including one raised by Word or by the path methods,
                // is logged and written to the progress dialog, and the method then returns
                // normally.
                log.Error(string.Format(StringTable.bke(), Path.GetFileNameWithoutExtension(sourcePath) + StringTable.BLU()), ex);
                ProgressDialog.LogMessage(string.Format(StringTable.bke(), Path.GetFileNameWithoutExtension(sourcePath) + StringTable.BLU()));
            }
            catch (Exception ex)
            {
                // Every other exception is logged and written to the progress dialog the same way,
                // then rethrown to the caller.
                log.Error(string.Format(StringTable.bke(), Path.GetFileNameWithoutExtension(sourcePath) + StringTable.BLU()), ex);
                ProgressDialog.LogMessage(string.Format(StringTable.bke(), Path.GetFileNameWithoutExtension(sourcePath) + StringTable.BLU()));
                throw;
            }
        }

        /// <summary>
        /// Удаляет содержимое после последней таблицы и после последней строки документа и сохраняет его.
        /// </summary>
        /// <param name="path">Полный путь к файлу.</param>
        public static void TrimShortDocument(string path)
        {
            try
            {
                // невидимое приложение
                object wordApplication = Interaction.CreateObject(StringTable.bKA(), StringTable.ao());
                // The document is opened outside the inner try. If the open throws, the exception
                // goes straight to the outer catch, which only logs it.
                if (wordApplication is null) { throw new Exception(); }
                object document = NewLateBinding.LateGet(NewLateBinding.LateGet(wordApplication, null, StringTable.BLv(), new object[0], null, null, null), null, StringTable.aLR(), new object[] { path }, null, null, null);
                try
                {
                    // обрабатываем только документы, в которых меньше 1200 страниц
                    if (Convert.ToInt32(NewLateBinding.LateGet(document, null, StringTable.bkF(), new object[] { Word.WdStatistic.wdStatisticPages }, null, null, null)) < 1200)
                    {
                        // Finds the last table through a document member that returns a
                        // Word.Range. EndOf with the story unit and extend mode stretches that
                        // range to the end of the document.
                        Word.Range range = (Word.Range)NewLateBinding.LateGet(NewLateBinding.LateGet(document, null, StringTable.Bmz(), new object[0], null, null, null), null, StringTable.bkf(), new object[] { Word.WdGoToItem.wdGoToTable, Word.WdGoToDirection.wdGoToLast }, null, null, null);
                        object unit = Word.WdUnits.wdStory;
                        object extend = Word.WdMovementType.wdExtend;
                        range.EndOf(ref unit, ref extend);
                        object deleteUnit = Word.WdUnits.wdCharacter;
                        // The delete count is the number of characters in the extended range, so
                        // deleting in character units removes everything from the last table to
                        // the end.
                        object count = range.Characters.Count;
                        range.Delete(ref deleteUnit, ref count);
                        range = null;
                        // Repeats the same steps starting from the last line, so trailing content
                        // after that line is deleted as well. Both passes are skipped for
                        // documents of 1200 pages or more, but the save below still runs.
                        range = (Word.Range)NewLateBinding.LateGet(NewLateBinding.LateGet(document, null, StringTable.Bmz(), new object[0], null, null, null), null, StringTable.bkf(), new object[] { Word.WdGoToItem.wdGoToLine, Word.WdGoToDirection.wdGoToLast }, null, null, null);
                        unit = Word.WdUnits.wdStory;
                        extend = Word.WdMovementType.wdExtend;
                        range.EndOf(ref unit, ref extend);
                        deleteUnit = Word.WdUnits.wdCharacter;
                        count = range.Characters.Count;
                        range.Delete(ref deleteUnit, ref count);
                        range = null;
                    }

                    // сохраняем
                    NewLateBinding.LateCall(document, null, StringTable.bkG(), new object[0], null, null, null, true);
                }
                catch (Exception ex)
                {
                    // The error is shown to the user, and the finally still closes the document
                    // and quits Word.
                    MessageDisplay.ShowExceptionMessage(ex, null);
                }
                finally
                {
                    // Close and quit are each wrapped in an empty catch, so a failure in one does
                    // not prevent the wrapper release that follows it.
                    try { NewLateBinding.LateCall(document, null, StringTable.aLs(), new object[0], null, null, null, true); } catch (Exception) { }
                    if (document != null) Marshal.ReleaseComObject(document);
                    document = null;

                    try { NewLateBinding.LateCall(wordApplication, null, StringTable.BuG(), new object[0], null, null, null, true); } catch (Exception) { }
                    if (wordApplication != null) Marshal.ReleaseComObject(wordApplication);
                    wordApplication = null;
                }
            }
            catch (Exception ex)
            {
                // The outer catch only logs. No warning is shown, and the method returns normally.
                log.Error(StringTable.bkg(), ex);
            }
        }
    }
}
