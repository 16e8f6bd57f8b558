/*
 * Converts Word-readable documents to PDF through Word automation: singly with a Word instance it
 * starts, singly with a caller's instance, or in a batch that shares one instance. Each path runs
 * the same steps: check the Word version with OfficeUtils, turn off conversion prompts, open the
 * source, save it as PDF, close without saving and delete the source. A rejected Word version
 * leaves no PDF and keeps the source. The methods that create Word quit it and release the COM
 * objects in finally blocks, then force a garbage collection.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.PDFGenerator
{
    public class PDFGenerator
    {
        private static ILog _log = LogManager.GetLogger(typeof(PDFGenerator));

        /// <summary>
        /// Returns without doing anything when the source file does not exist. Errors are logged
        /// and rethrown to the caller.
        /// </summary>
        public static void ConvertDocToPdf(string fileNameDoc, string fileNamePdf)
        {
            if (!File.Exists(fileNameDoc))
            {
                return;
            }

            Word.Application application = null;
            Word.Document document = null;

            try
            {
                // Late-bound CreateObject starts a new Word instance owned by this method, kept
                // hidden so no window appears.
                application = (Word.Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");
                application.Visible = false;

                if (OfficeUtils.CheckOfficeVersionUsingCom(application))
                {
                    // Turning off ConfirmConversions keeps the opening of a file Word has to
                    // convert from stopping at a confirmation dialog.
                    application.Options.ConfirmConversions = false;
                    document = application.Documents.Open(fileNameDoc);
                    document.SaveAs(fileNamePdf, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatPDF);
                    // Close(false) discards changes, so the source is not rewritten. It is deleted
                    // next, and only after the PDF was saved.
                    document.Close(false);

                    if (File.Exists(fileNameDoc))
                    {
                        File.Delete(fileNameDoc);
                    }
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при формировании документа: {0}", ex.Message);
                throw ex;
            }
            finally
            {
                // Quit and release happen only when both the application and the document were
                // obtained.
                if (application != null && document != null)
                {
                    application.Quit();
                    if (Marshal.IsComObject(document)) Marshal.ReleaseComObject(document);
                    if (Marshal.IsComObject(application)) Marshal.ReleaseComObject(application);
                }

                document = null;
                application = null;
            }

            // Collecting and then waiting for finalizers lets any remaining COM wrappers release
            // their references to Word.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Converts with a Word instance the caller owns. The instance is neither created nor quit
        /// here and only the opened document is released, so one instance can serve many calls.
        /// </summary>
        public static void ConvertDocToPdf(string fileNameDoc, string fileNamePdf, Word.Application application)
        {
            if (!File.Exists(fileNameDoc))
            {
                return;
            }

            Word.Document document = null;

            try
            {
                if (OfficeUtils.CheckOfficeVersionUsingCom(application))
                {
                    application.Options.ConfirmConversions = false;
                    document = application.Documents.Open(fileNameDoc);
                    // AddToRecentFiles: false keeps the generated PDF out of Word's recent-files
                    // list.
                    document.SaveAs(fileNamePdf, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatPDF, AddToRecentFiles: false);
                    document.Close(false);

                    if (File.Exists(fileNameDoc))
                    {
                        File.Delete(fileNameDoc);
                    }
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при формировании документа: {0}", ex.Message);
                throw ex;
            }
            finally
            {
                if (document != null)
                {
                    if (Marshal.IsComObject(document)) Marshal.ReleaseComObject(document);
                }
            }
        }

        /// <summary>
        /// Converts each entry, whose key is the source path and whose value is the PDF path, with
        /// one shared Word instance. checkIsCancel is asked before each document and stops the rest
        /// once it returns true. progressHandler, if given, gets a message before and after each
        /// document. Failures of single documents are logged inside OpenDocAndSave and do not stop
        /// the loop; only failures outside it, such as starting Word or a callback throwing, reach
        /// the catch and are rethrown.
        /// </summary>
        public static void ConvertManyDocToPdf(IDictionary<string,string> pathDictionary, CancelConvertProcessHandler checkIsCancel = null, ConvertProgressHandler progressHandler = null)
        {
            Word.Application application = null;

            try
            {
                if (progressHandler != null)
                {
                    progressHandler("Создаём объект Word.Application...");
                }
                application =
                    (Word.Application)
                        Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");
                application.Visible = false;

                // The two loops ensure that the cancel delegate is called only when one was
                // supplied.
                if (checkIsCancel == null)
                {
                    foreach (var key in pathDictionary)
                    {
                        progressHandler?.Invoke("Сохраняем документ " + key.Value);
                        OpenDocAndSave(application, key.Key, key.Value);
                        progressHandler?.Invoke("Сохранили документ " + key.Value);
                    }
                }
                else
                {
                    foreach (var key in pathDictionary)
                    {
                        if (checkIsCancel())
                        {
                            break;
                        }
                        progressHandler?.Invoke("Сохраняем документ " + key.Value);
                        OpenDocAndSave(application, key.Key, key.Value);
                        progressHandler?.Invoke("Сохранили документ " + key.Value);
                    }
                }
                }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при формировании документа: {0}", ex.Message);
                progressHandler?.Invoke("Что-то пошло не так. Откатываем изменения..");
                throw ex;
            }
            finally
            {
                // Runs whether the batch finished, failed or was cancelled, so Word is quit once
                // it was created.
                progressHandler?.Invoke("Заканчиваем процесс. Закрываем объект Word.Application...");
                if (application != null)
                {
                    application.Quit();
                    if (Marshal.IsComObject(application)) Marshal.ReleaseComObject(application);
                }
                application = null;
            }

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Converts one document with the given instance and runs the version check again for each
        /// document. Any exception is logged with the PDF file name and swallowed.
        /// </summary>
        private static void OpenDocAndSave(Word.Application word, string fileNameDoc, string fileNamePdf)
        {
            Word.Document document = null;

            try
            {
                if (OfficeUtils.CheckOfficeVersionUsingCom(word))
                {
                    word.Options.ConfirmConversions = false;
                    document = word.Documents.Open(fileNameDoc);
                    document.SaveAs(fileNamePdf, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatPDF);
                    document.Close(false);

                    if (File.Exists(fileNameDoc))
                    {
                        File.Delete(fileNameDoc);
                    }
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Документ \"{0}\" не сформирован: {1}", Path.GetFileName(fileNamePdf), ex.Message);
            }
            finally
            {
                if (document != null)
                {
                    if (Marshal.IsComObject(document)) Marshal.ReleaseComObject(document);
                }

                document = null;
            }
        }

        /// <summary>
        /// Receives progress text during a batch conversion.
        /// </summary>
        public delegate void ConvertProgressHandler(string message);

        /// <summary>
        /// Returns true to stop the batch before the next document.
        /// </summary>
        public delegate bool CancelConvertProcessHandler();
    }
}
