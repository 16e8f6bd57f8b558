/*
 * A WebBrowser control that assembles Word-ready HTML files from a template rendered inside a
 * loaded page. StartGeneration raises Started and navigates to the generator page. Because
 * ObjectForScripting is this instance, script in that page can call the public methods to fetch
 * the template and the JSON data, to hand back rendered parts through WriteContentPart and to
 * trigger SaveDocument. SaveDocument wraps the collected parts in the Word header and styles and
 * writes them as temp .html files through PrintHtmlDocument, either as one file or one per part.
 * It reports progress, deletes the files it wrote on cancel or error, and always ends with
 * Completed.
 */
using GARTARO.Data.CS.Documents.HtmlToDocument.Base;
using GARTARO.Data.CS.Documents.HtmlToDocument.Interface;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using static GARTARO.Data.CS.Documents.HtmlToDocument.HtmlToDocumentGenerator;

namespace GARTARO.Data.CS.Documents.HtmlToDocument
{
    [ComVisible(true)]
    public class HtmlToDocumentGenerator : WebBrowser, OBVEVO.WebForms.Interfaces.IGeneratorExternal
    {
        public delegate bool CheckIsCancel();
        public enum SaveStructure
        {
            AsOne,
            AsMany
        }

        /// <summary>
        /// Inserted between parts in AsOne mode so that each part begins on a new page in the
        /// merged document.
        /// </summary>
        private const string PageBreakSeparator = "<br clear=all style='mso-special-character:line-break;page-break-before:always;mso-break-type:section-break'>";
        /// <summary>
        /// FillHtml places this after DocHeader and DocStyles, so the part content goes into the
        /// body.
        /// </summary>
        private const string HeadEnd = "</head><body>";
        private const string DocEnd = "</body></html>";

        protected readonly PrintHtmlDocument printHtmlDocument = new PrintHtmlDocument();
        protected readonly CheckIsCancel CheckCancel;
        protected readonly IHtmlContentController controller;
        protected readonly IDocumentPathGenerator pathGenerator;

        protected readonly string docTemplatePath;
        protected readonly string docTitle;
        protected readonly SaveStructure saveAs;

        /// <summary>
        /// Parts are kept in the order WriteContentPart receives them; nothing in this class clears
        /// the list, so a second save would include earlier parts.
        /// </summary>
        protected readonly List<string> pages = new List<string>();

        private string docHeader;
        private string docStyles;

        public HtmlToDocumentGenerator(IHtmlContentController generatorController,
            string htmlDocTemplatePath,
            string docTemplateTitle = null,
            CheckIsCancel cancelCheck = null,
            SaveStructure saveStructure = SaveStructure.AsOne
            )
        {
            controller = generatorController;
            docTemplatePath = htmlDocTemplatePath;
            pathGenerator = generatorController.PathGenerator;
            docTitle = docTemplateTitle;
            // With no callback supplied, the check always returns false and generation cannot be
            // cancelled.
            CheckCancel = cancelCheck ?? CheckCancelDefault;
            saveAs = saveStructure;

            // Makes the public members of this ComVisible class callable from script in the
            // navigated page.
            ObjectForScripting = this;
        }

        private bool CheckCancelDefault()
        {
            return false;
        }

        protected virtual string DocHeader
        {
            // Read from disk on first access and cached in the field; an empty file leaves the
            // field empty, so it is read again on every access.
            get { return docHeader = string.IsNullOrEmpty(docHeader) ? File.ReadAllText(HtmlDocPathHelper.DefaultHeaderForWord) : docHeader; }
        }

        protected virtual string DocStyles
        {
            get { return docStyles = string.IsNullOrEmpty(docStyles) ? File.ReadAllText(HtmlDocPathHelper.DefaultStylesForWord) : docStyles; }
        }

        /// <summary>
        /// Two steps per output file: AsOne gives 2, AsMany with 3 parts gives 6. AddDocument
        /// advances only one step per file, so 3 parts reach 3 of 6.
        /// </summary>
        protected int maxSteps
        {
            get
            {
                var result = 1;
                if (saveAs == SaveStructure.AsMany)
                {
                    result = pages.Count;
                }
                return result * 2;
            }
        }

        /// <summary>
        /// Increased by AddDocument and never reset here, so it keeps counting across saves on the
        /// same instance.
        /// </summary>
        protected int currentStep { get; set; }
        #region Public Events
        public event EventHandler<StartArgs> Started;
        public class StartArgs : EventArgs
        {
            public readonly string DocTemplateName;

            public StartArgs(string docName)
            {
                DocTemplateName = docName;
            }
        }

        public event EventHandler<ProgressArgs> GenerationProgress;
        public class ProgressArgs : EventArgs
        {
            public readonly int MaxProgress;
            public int CurrentProgress { get; private set; }
            public string Message { get; private set; }

            public ProgressArgs(int max, int current, string message = null)
            {
                MaxProgress = max;
                CurrentProgress = current;
                Message = message;
            }

            public ProgressArgs SetMessage(string message)
            {
                Message = message;
                return this;
            }

            public ProgressArgs SetProgress(int progress)
            {
                CurrentProgress = progress;
                return this;
            }
        }

        public event EventHandler Cancelled;

        public event EventHandler<FailureResultArgs> Failure;
        public class FailureResultArgs : EventArgs
        {
            public readonly Exception Exception;

            public FailureResultArgs(Exception e)
            {
                Exception = e;
            }
        }

        public event EventHandler<SuccessResultArgs> Success;
        public class SuccessResultArgs : EventArgs
        {
            public readonly string[] ResultPaths;

            public SuccessResultArgs(string[] resultPaths)
            {
                ResultPaths = resultPaths;
            }
        }

        public event EventHandler Completed;

        #endregion

        #region Public
        public void StartGeneration()
        {
            // Falls back to "документ" when no title was given.
            Started?.Invoke(this, new StartArgs(string.IsNullOrEmpty(docTitle) ? "документ" : docTitle));
            Navigate(HtmlDocPathHelper.PathToDocGenerator);
            // The total is not known yet, so int.MaxValue is used as the maximum.
            GenerationProgress?.Invoke(this, new ProgressArgs(int.MaxValue, 0, "Собираем данные"));
        }

        public string GetItemsData()
        {
            return controller.GetItemsJsonForDocument();
        }

        public string GetStaticData()
        {
            return controller.GetStaticDataJsonForDocument();
        }

        public string GetTemplate()
        {
            return File.ReadAllText(docTemplatePath);
        }

        public void WriteContentPart(string content)
        {
            pages.Add(content);
        }

        public void SaveDocument()
        {
            // A single progress instance is mutated and reused, so every event in this save
            // receives the same object.
            var progress = new ProgressArgs(maxSteps, currentStep);
            var resultPaths = new List<string>();
            try
            {
                GenerationProgress?.Invoke(this, progress.SetMessage("Формируем временные файлы..."));

                var partToWrite = string.Empty;
                switch (saveAs)
                {
                    case SaveStructure.AsMany:
                        foreach (var page in pages)
                        {
                            partToWrite = FillHtml(page);

                            resultPaths.Add(AddDocument(partToWrite, progress));

                            // Cancellation is checked only after a file has been written; the
                            // files written so far, including this one, are then deleted.
                            if (CheckCancel())
                            {
                                DeleteGeneratedDocs(resultPaths, progress);
                                Cancelled?.Invoke(this, null);
                                return;
                            }
                        }
                        break;
                    case SaveStructure.AsOne:
                        // Example: parts A and B become "A<separator>B", which is wrapped once and
                        // written as a single file.
                        var pagesTotal = string.Join(PageBreakSeparator, pages);
                        partToWrite = FillHtml(pagesTotal);
                        resultPaths.Add(AddDocument(partToWrite, progress));
                        if (CheckCancel())
                        {
                            DeleteGeneratedDocs(resultPaths, progress);
                            Cancelled?.Invoke(this, null);
                            return;
                        }
                        break;
                }
                Success?.Invoke(this, new SuccessResultArgs(resultPaths.ToArray()));
            }
            catch (Exception e)
            {
                // Files written before the exception are removed; the exception is not rethrown
                // and reaches callers only through Failure.
                DeleteGeneratedDocs(resultPaths, progress);
                Failure?.Invoke(this, new FailureResultArgs(e));
            }
            finally
            {
                // Runs after success, failure and the early return on cancel alike.
                Completed?.Invoke(this, null);
            }
        }
        #endregion

        private string FillHtml(string content)
        {
            return $"{DocHeader}{DocStyles}{HeadEnd}{content}{DocEnd}";
        }

        private string AddDocument(string content, ProgressArgs progress)
        {
            // Each call gets a fresh path, because the path generator skips names that already
            // exist on disk.
            var path = pathGenerator.GetTempStoragePath(".html");

            var directoryPath = Path.GetDirectoryName(path);
            var docName = Path.GetFileName(path);

            // No images are passed, so the writer skips its image step.
            var addedDocumentPath = printHtmlDocument.WriteDocument(content, directoryPath, docName);

            // Pre-increment, so the first file reports step 1.
            GenerationProgress?.Invoke(this, progress.SetMessage($"Сформировали временный файл {docName}").SetProgress(++currentStep));

            return addedDocumentPath;
        }

        private void DeleteGeneratedDocs(List<string> paths, ProgressArgs progress)
        {
            foreach (var path in paths)
            {
                RemoveFileSafety(path, progress);
            }
        }

        /// <summary>
        /// Deletes the file if it exists, then its folder if that folder is left empty, which
        /// removes the temp subfolder created by the path generator.
        /// </summary>
        private void RemoveFileSafety(string path, ProgressArgs progress)
        {
            GenerationProgress?.Invoke(this, progress.SetMessage($"Удаляем файл {path}"));
            if (File.Exists(path))
            {
                File.Delete(path);
            }
            var directoryPath = Path.GetDirectoryName(path);
            if (Directory.Exists(directoryPath) && !Directory.EnumerateFileSystemEntries(directoryPath).Any())
            {
                GenerationProgress?.Invoke(this, progress.SetMessage($"Удаляем папку {directoryPath}"));
                Directory.Delete(directoryPath);
            }
        }
    }
}
