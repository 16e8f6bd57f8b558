/*
 * Runs one export through an ExportBrowser shown inside a progress dialog, then post-processes and
 * cleans up what the browser produced. StartExport clears the shared stopped flag, builds the
 * browser with IsStopped as its cancel check, and makes closing the dialog set that flag. The
 * Completed handler maps each produced file through the caller's transform, can copy the files to
 * resolved paths, reports a single result through the callback, and removes temporary files.
 * Finished closes the dialog.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using log4net;
using App.Reports;
using App.Resources;
using App.Sync;

namespace App.Data5
{
    public static class ExportJob
    {
        /// <summary>
        /// Static, so all exports started from this class share it: each StartExport call clears
        /// it, which also clears a stop requested for an export still running.
        /// </summary>
        private static bool stopped = false;
        private static readonly ILog log = LogManager.GetLogger(typeof(ExportJob));

        public delegate string NameTransform(string legalCode);
        public delegate string OutputCallback(string fileName);

        private static bool IsStopped()
        {
            return stopped;
        }

        public static void StartExport(IWorksheetMap source, string htmlPath, NameTransform transform, string fileName, string title = null,
            ExportBrowser.ExportMode mode = ExportBrowser.ExportMode.Single, bool copyFiles = true, bool notifySingle = true, OutputCallback resultCallback = null)
        {
            stopped = false;

            ExportBrowser pdfReportPreview = new ExportBrowser(source, htmlPath, title, new ExportBrowser.CancelPredicate(IsStopped), mode);
            Form dialog = ProgressDialog.CreateDialog(pdfReportPreview, title, StringTable.ExportDialogText(), true, false);

            // Closing the dialog by any means counts as a stop; Capture polls the flag through
            // IsStopped after each file it saves.
            dialog.FormClosing += (object sender, FormClosingEventArgs e) => { stopped = true; };

            List<string> sourceFiles = new List<string>();
            List<string> targetNames = new List<string>();
            List<string> copiedFiles = new List<string>();

            pdfReportPreview.Failed += (object sender, ExportBrowser.FailedEventArgs e) =>
            {
                ProgressDialog.LogMessage(e.Error.Message);
                log.Error(StringTable.ExportErrorPrefix() + title + StringTable.ExportErrorSeparator() + e.Error.Message);
            };
            pdfReportPreview.Completed += (object sender, ExportBrowser.CompletedEventArgs e) =>
            {
                sourceFiles.AddRange(e.Files);
                // After a stop, the remaining entries are skipped, so targetNames can end up
                // shorter than sourceFiles.
                foreach (string legalCode in sourceFiles)
                {
                    if (!stopped)
                    {
                        string newFile = transform(legalCode);
                        targetNames.Add(newFile);
                        ProgressDialog.LogMessage(StringTable.TransformedFilePrefix() + legalCode + StringTable.TransformedFileSeparator() + newFile);
                    }
                }
                if (!stopped && copyFiles)
                {
                    foreach (string legalCode in sourceFiles)
                    {
                        string newFilePath = source.GetSheetColumn().ResolveFormula(fileName);
                        File.Copy(legalCode, newFilePath);
                        copiedFiles.Add(newFilePath);
                        ProgressDialog.LogMessage(StringTable.CopiedFilePrefix() + newFilePath);
                    }
                }
                // The callback fires only when exactly one result exists, and a copied file wins
                // over a transformed name; for example, three copies in Multiple mode give no
                // callback at all.
                if (notifySingle && resultCallback != null)
                {
                    if (copiedFiles.Count == 1)
                        resultCallback(copiedFiles.First());
                    else if (targetNames.Count == 1)
                        resultCallback(targetNames.First());
                }
                // The saved HTML files and any transformed names that exist as files are always
                // removed; copies are kept unless the export was stopped.
                DeleteAll(sourceFiles);
                DeleteAll(targetNames);
                if (stopped)
                    DeleteAll(copiedFiles);
                log.DebugFormat(StringTable.ExportFinishedPrefix() + title);
            };
            pdfReportPreview.Started += (object sender, ExportBrowser.StartedEventArgs e) => { ProgressDialog.LogMessage(e.Title); };
            pdfReportPreview.Progress += (object sender, ExportBrowser.ProgressEventArgs e) => { ProgressDialog.LogMessage(e.Message); };
            pdfReportPreview.Finished += (object sender, EventArgs e) => { ProgressDialog.CloseCurrent(); };
            // Called last so that the Started event and the first Progress event reach handlers
            // that are already attached.
            pdfReportPreview.Start();
        }

        private static void DeleteAll(List<string> docs)
        {
            foreach (string doc in docs)
            {
                DeleteFile(doc);
                DeleteFileDirectory(doc);
            }
        }

        private static void DeleteFile(string path)
        {
            if (File.Exists(path))
            {
                File.Delete(path);
            }
        }

        /// <summary>
        /// The directory is removed only when it is empty; a path with no directory part gives
        /// null, and Directory.Exists(null) is false.
        /// </summary>
        private static void DeleteFileDirectory(string path)
        {
            string directory = Path.GetDirectoryName(path);
            if (Directory.Exists(directory) && !Directory.EnumerateFileSystemEntries(directory).Any())
            {
                Directory.Delete(directory);
            }
        }
    }
}
