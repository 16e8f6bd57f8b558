using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Common.CS;
using System.IO;
using GARTARO.Common;
using log4net;
using GARTARO.Data.CS.Documents.HtmlToDocument.Interface;
using OBVEVO.WebForms.Helpers;

namespace GARTARO.Data.CS.Documents.HtmlToDocument
{
    /// <summary>
    /// Runs HTML template generation behind a progress window, converts and stores the results, and
    /// cleans up temporary files. The cancel flag is static, so only one generation at a time can
    /// use it.
    /// </summary>
    public static class HtmlToDocProgress
    {
        /// <summary>
        /// Метод для переопределения конвертации
        /// </summary>
        public delegate string HtmlConversionMethod(string htmlPath);
        /// <summary>
        /// Set when the progress window closes and read by the generator through IsCancelled.
        /// </summary>
        private static bool _isCancelled = false;
        public delegate string OpenDocMethod(string docPath);
        private static readonly ILog _log = LogManager.GetLogger(typeof(HtmlToDocProgress));

        private static bool IsCancelled()
        {
            return _isCancelled;
        }
        
        /// <param name="generatorController">Контроллер, который устанавливает правила для генерации</param>
        /// <param name="htmlDocTemplatePath">Входящий объект Html файла</param>
        /// <param name="HtmlConvert">Метод изменения html</param>
        /// <param name="destExt">Конечное расширение для файла.</param>
        /// <param name="docTemplateTitle">Имя шаблона, который начнет генерацию в generator.html</param>
        /// <param name="saveStructure">Аргумент сохранения структуры. На данный момент говорит о том сохранять ли каждую страницу отдельно или одним документом</param>
        /// <param name="saveInFM">Флаг обозначает, нужно ли сохранять в файловый движок</param>
        /// <param name="openFile">Флаг обозначает, нужно ли открывать сгенерированный документ</param>
        /// <param name="OpenDoc">Метод открытия файла</param>
        public static void GenerateDoc(IHtmlContentController generatorController, 
            string htmlDocTemplatePath,
            HtmlConversionMethod HtmlConvert,
            string destExt,
            string docTemplateTitle = null,
            HtmlToDocumentGenerator.SaveStructure saveStructure = HtmlToDocumentGenerator.SaveStructure.AsOne,
            bool saveInFM = true,
            bool openFile = true,
            OpenDocMethod OpenDoc = null)

        {
            // The flag is reset first, because it is static and would otherwise carry over a
            // cancel from the previous run.
            _isCancelled = false;
            HtmlToDocumentGenerator htmlToDoc = new HtmlToDocumentGenerator(generatorController, htmlDocTemplatePath, docTemplateTitle, IsCancelled, saveStructure);
            var progressBar = Progress.Start(htmlToDoc, docTemplateTitle, "Формируем название файла", true, false);
            ((Form)progressBar).FormClosing += (s, e) => { _isCancelled = true; };
            List<string> resultHtmlPaths = new List<string>();
            List<string> resultDocPathsFromHtml = new List<string>();
            List<string> resultDocPathsInFm = new List<string>();

            htmlToDoc.Started += (sender, args) => Progress.ShowMessage(args.DocTemplateName);
            htmlToDoc.GenerationProgress += (sender, argsProgress) => Progress.ShowMessage(argsProgress.Message);

            // A failure is only shown and logged. Nothing is converted or deleted in that case.
            htmlToDoc.Failure += (sender, args) =>
                {
                    Progress.ShowMessage(args.Exception.Message);
                    _log.Error($"При генерации документа {docTemplateTitle} возникла ошибка: {args.Exception.Message}");
                };
            htmlToDoc.Success += (sender, args) =>
                {
                    // Conversion stops at the first cancelled check, so some files may be left
                    // unconverted.
                    resultHtmlPaths.AddRange(args.ResultPaths);
                    foreach (var path in resultHtmlPaths)
                    {
                        if (_isCancelled)
                            break;
                        var resultPath = HtmlConvert(path);
                        resultDocPathsFromHtml.Add(resultPath);
                        Progress.ShowMessage($"Конвертировали из {path} в {resultPath}");
                    }
                    // Non-short-circuit & gives the same result here, because both operands are
                    // plain bools.
                    if (!_isCancelled & saveInFM) // если не нажали алт + F4 и нужно сохранить в ФМ
                    { 
                        foreach (var path in resultDocPathsFromHtml)
                        {
                            // A new storage path is requested for each file, so several pages give
                            // several stored files.
                            var filePathInFileStore = generatorController.PathGenerator.GetFileStoragePath(destExt);
                            File.Copy(path, filePathInFileStore);
                            resultDocPathsInFm.Add(filePathInFileStore);
                            Progress.ShowMessage($"Сохранили в файловом хранилище {filePathInFileStore}");
                        }
                    }

                    // A document is opened only when exactly one result exists. Several pages are
                    // saved but not opened.
                    if (OpenDoc != null && openFile)
                    {
                        // если файл есть в хранилище, надо открыть там
                        if (resultDocPathsInFm.Count == 1)
                            OpenDoc(resultDocPathsInFm.First());
                        // иначе - открываем в TempGeneratedDocuments
                        else if (resultDocPathsFromHtml.Count == 1)
                            OpenDoc(resultDocPathsFromHtml.First());
                    }
                    
                    // почистим от исходных html
                    DeleteAll(resultHtmlPaths); 
                    // почистим от сгенерированных дубликатов в TempGeneratedDocuments
                    DeleteAll(resultDocPathsFromHtml);
                    // почистим от файлов в хранилище, если мы нажали крестик в прогресс-баре
                    if (_isCancelled) 
                    {
                        // On cancel, files already copied to storage are removed again.
                        DeleteAll(resultDocPathsInFm);
                    }
                    // The message is concatenated, so a '{' in the title would be read as a format
                    // placeholder.
                    _log.DebugFormat("Закончили генерацию документов: " + docTemplateTitle);
                };
            // The progress window closes on completion, whatever the outcome.
            htmlToDoc.Completed += (sender, args) => Progress.CloseP();
            htmlToDoc.StartGeneration();
        }

        private static void DeleteAll(List<string> resultPaths)
        {
            foreach (var path in resultPaths)
            {
                DeleteAndClearParentDir(path);
            }
        }

        /// <summary>
        /// Deletes the file if it exists and, when the directory checked is empty, deletes the
        /// file's parent directory.
        /// </summary>
        private static void DeleteAndClearParentDir(string deletedFilePath)
        {
            if (File.Exists(deletedFilePath))
                File.Delete(deletedFilePath);
            var parentDir = Path.GetDirectoryName(deletedFilePath);
            if (!Directory.EnumerateFileSystemEntries(Path.GetDirectoryName(parentDir)).Any())
                Directory.Delete(parentDir);
        }
    }
}
