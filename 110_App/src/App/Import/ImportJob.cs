/*
 * Runs a spreadsheet import on a background thread and collects its messages in a log file writer,
 * whose path is exposed as Status. Start chooses a reader and a worker method from the SortField
 * value, opens the source and gets a cursor. It starts the thread only when a cursor exists, and
 * writes errors from opening to the log rather than throwing them. Each worker writes header
 * lines, creates its importer bound to the database id, and passes it to ProcessRows. ProcessRows
 * feeds rows until the cursor is exhausted, counts rejected rows, closes the source and finishes
 * the importer. Progress goes through the inherited Progress object.
 */
using System;
using System.IO;
using log4net;
using System.Threading;
using AmaCore;
using App.Access;
using App.Appointments;
using App.Core2;
using App.Processing;
using App.Resources;
using Contracts;
using CreditorRegistry;
using Efrsb.Messages;

namespace App.Import
{
    using System.Runtime.InteropServices;

    [ComVisible(true)]
    public class ImportJob : ReportWorker, IDisposable
    {

        /// <summary>
        /// Database id, passed to each importer a worker creates.
        /// </summary>
        private Guid _appDbID;

        /// <summary>
        /// Holds the data-type row given to Start. Its Period goes into the header messages and its
        /// DateBegin into the payment and control-document importers.
        /// </summary>
        private ItemGroup.AssetCategoryRow _excelImportFile;
        private ILog _log;

        private ImportStrategy _worksheetReader;
        /// <summary>
        /// Row cursor, null until Start opens the source. The workers and ProcessRows use it after
        /// the thread starts.
        /// </summary>
        private IViewContext _importFileInfo;
        /// <summary>
        /// A new writer is made on each Start, so messages from an earlier run are not carried
        /// over.
        /// </summary>
        private LogFileWriter _messageSender;

        private string _filePath;

        /// <summary>
        /// Иницилизирует экземпляр класса.
        /// </summary>
        /// <param name="appDbID">Идентификатор базы данных арбитражного управляющего.</param>
        public ImportJob(System.Guid appDbID)
        {
            _log = log4net.LogManager.GetLogger(typeof(ImportJob));
            this._appDbID = appDbID;
        }

        /// <summary>
        /// Выполняет задачу Импорта.
        /// </summary>
        /// <param name="filePath">Путь к файлу-источнику.</param>
        /// <param name="excelImportFile">Тип файла для импорта.</param>
        /// <param name="excelDataType">Тип данных внутри файла.</param>
        public void Start(string filePath, SortField excelImportFile, ItemGroup.AssetCategoryRow excelDataType)
        {
            // Level1 is reported before setup. Level0 is reported only after the worker thread
            // starts, which is what StartAndWait checks before it joins.
            Progress.Report(Priority.Level1);

            this._messageSender = new LogFileWriter();
            _filePath = filePath;
            _excelImportFile = excelDataType;

            var setting = new ImportFileSettings(filePath);
            SortField importFileType = excelImportFile;
            switch (importFileType)
            {
                case SortField.Name:
                    _worksheetReader = new PeriodSource(setting);
                    WorkThread = new Thread(RunControlDocumentsImport);
                    break;
                case SortField.Date:
                    _worksheetReader = new AccountSource(setting);
                    WorkThread = new Thread(RunRequiredPaymentsImport);
                    break;
                case SortField.Type:
                    _worksheetReader = new ValidatedReportBuilder(setting);
                    WorkThread = new Thread(RunEventsImport);
                    break;
                default:
                    MessageDisplay.ShowGeneralError();
                    break;
            }

            // The flags are reset before the source is opened, so a reused job starts uncancelled
            // and unfinished.
            Progress.CancelRequested = false;
            Progress.Started = true;
            Progress.Finished = false;
            Progress.SetStep(5);
            Progress.Report(0);
            try
            {
                _worksheetReader.Source().Open();
                _importFileInfo = _worksheetReader.GetCursor();
                // A null cursor means the expected sheet was not found. The source is closed here
                // and no thread is started.
                if (_importFileInfo == null)
                {
                    _messageSender.AppendLine(String.Format(StringTable.cTaskIvalidSheetName(), _worksheetReader.Source().Name()));
                    _messageSender.AppendLine(StringTable.cTaskDataNotFound());
                    _worksheetReader.Source().Close();
                }
                else
                {
                    WorkThread.Start();
                    Progress.Report(Priority.Level0);
                }
            }
            catch (FileLoadException err)
            {
                _log.Warn(err.Message, err);
                _messageSender.AppendLine(String.Format(StringTable.cTaskIvalidSheetName(), _worksheetReader.Source().Name()));
                _messageSender.AppendLine(StringTable.cTaskDataNotFound());
            }
            catch (FileNotFoundException err)
            {
                _log.Warn(err.Message, err);
                _messageSender.AppendLine(String.Format(StringTable.cTaskNotFileMarketFolder(), _worksheetReader.Source().Name()));
            }
            catch (ApplicationException)
            {
                _messageSender.AppendLine(String.Format(StringTable.cTaskNotRequiredExcelVersion()));
            }
        }

        /// <summary>
        /// Выполняет задачу Импорта и ожидает её завершения.
        /// </summary>
        /// <param name="filePath">Путь к файлу-источнику.</param>
        /// <param name="excelImportFile">Тип файла для импорта.</param>
        /// <param name="excelDataType">Тип данных внутри файла.</param>
        public void StartAndWait(string filePath, SortField excelImportFile, ItemGroup.AssetCategoryRow excelDataType)
        {
            // Waits only when Start reported Level0, meaning the worker thread was started. On
            // every failure path it returns at once.
            Start(filePath, excelImportFile, excelDataType);
            if (Progress.GetStatus() == Priority.Level0)
            {
                WorkThread.Join();
            }
        }


        /// <summary>
        /// Импорт контрольных документов из таблицы.
        /// </summary>
        private void RunControlDocumentsImport()
        {
            // The finally block reports Level4 even if ProcessRows or the header lines throw, so
            // progress always reaches its end state.
            try
            {
                _messageSender.AppendLine(StringTable.cTaskRunAnalysis());
                _messageSender.AppendLine(String.Format(StringTable.cTaskDetectField(), this._importFileInfo.Window().Source().Name(), this._excelImportFile.Period));
                // Control documents are written with the data type's DateBegin and a null third
                // argument.
                RecordWriter tTaskReport = new RecordWriter(this._appDbID, this._excelImportFile.DateBegin, null);
                tTaskReport.SetMessageLog(_messageSender);
                ProcessRows(tTaskReport, StringTable.cTaskTypeContractAccount());

                _messageSender.AppendLine(StringTable.cTaskControlDocumentsImported());
                _messageSender.AppendLine(StringTable.cTaskImportFinished());
            }
            finally
            {
                Progress.Report(Priority.Level4);
            }
        }

        /// <summary>
        /// Импорт обязательных платежей из таблицы.
        /// </summary>
        private void RunRequiredPaymentsImport()
        {
            try
            {
                _messageSender.AppendLine(StringTable.cTaskRunAnalysis());
                _messageSender.AppendLine(String.Format(StringTable.cTaskDetectPaymentsField(), this._importFileInfo.Window().Source().Name(), this._excelImportFile.Period));
                // Required payments use the same DateBegin but a different importer type.
                TransactionImporter tTaskReport = new TransactionImporter(this._appDbID, this._excelImportFile.DateBegin);
                tTaskReport.SetMessageLog(_messageSender);
                ProcessRows(tTaskReport, StringTable.cTaskTypeRequiredPayments());

                _messageSender.AppendLine(StringTable.cTaskImportFinished());
            }
            finally
            {
                Progress.Report(Priority.Level4);
            }
        }

        /// <summary>
        /// Импорт графика из таблицы.
        /// </summary>
        private void RunEventsImport()
        {
            try
            {
                _messageSender.AppendLine(StringTable.cTaskRunAnalysis());
                _messageSender.AppendLine(String.Format(StringTable.cTaskDetectMounths(), this._importFileInfo.Window().Source().Name()));
                // Events need only the database id. Their header line names the sheet without a
                // period.
                ItemImporter tTaskReport = new ItemImporter(this._appDbID);
                tTaskReport.SetMessageLog(_messageSender);
                ProcessRows(tTaskReport, StringTable.cTaskTypeEvents());
                _messageSender.AppendLine(StringTable.cTaskEventsImported());
                _messageSender.AppendLine(StringTable.cTaskImportFinished());
            }
            finally
            {
                Progress.Report(Priority.Level4);
            }
        }

        /// <summary>
        /// Запускает заданный процесс импорта.
        /// </summary>
        /// <param name="reporter">Сборщик ошибок (репортер).</param>
        /// <param name="importType">Тип импорта.</param>
        public void ProcessRows(ImporterBase reporter, string importType)
        {
            // Counts rows rejected in this loop. It is added to the importer's own counts after
            // the loop.
            int errorCount = 0;


            try
            {
                // The loop ends when MoveNext returns null. ImportException and FormatException
                // reject a single row and the loop goes on, while any other exception stops the
                // whole import.
                while (true)
                {
                    try
                    {
                        IRecordSource record = this._importFileInfo.MoveNext();
                        if (record == null)
                        {
                            break;
                        }
                        Progress.Report(record.GetInstance());
                        reporter.Import(record);
                    }
                    catch (ImportException err)
                    {
                        // The message includes the cursor's Width value, the worksheet name taken
                        // through the window's range, and the exception's Detail text.
                        _messageSender.AppendLine(String.Format(StringTable.cTaskDataItemNotProcessingInvalidPattern(), this._importFileInfo.Width(), ((Excel._Worksheet)((EfrsbMessageDialog.ViewSettings.AdditionalDataInfo)this._importFileInfo.Window()).GetRange().Worksheet).Name, err.Detail()));
                        errorCount++;
                        // Reports an empty string so the progress text does not keep showing the
                        // rejected row.
                        Progress.Report(string.Empty);
                    }
                    catch (System.FormatException err)
                    {
                        _log.Debug(err.Message, err);
                        _messageSender.AppendLine(String.Format(StringTable.cTaskDataItemNotProcessingInvalidData(), this._importFileInfo.Width(), ((Excel._Worksheet)((EfrsbMessageDialog.ViewSettings.AdditionalDataInfo)this._importFileInfo.Window()).GetRange().Worksheet).Name));
                        errorCount++;
                        Progress.Report(string.Empty);
                    }
                }
            }
            catch (System.Exception err)
            {
                // Writes four diagnostic lines, reports Level4 and returns, so the counts below
                // and Finish are skipped. The finally block still closes the source.
                _log.Error(err.Message, err);
                _messageSender.AppendLine(String.Format(StringTable.cTaskDataNotProcessing(), this._importFileInfo.Width()));
                _messageSender.AppendLine(String.Format(StringTable.cTaskCheckExcelVersion()));
                _messageSender.AppendLine(String.Format(StringTable.cTaskNotFoundOrCorrectTable()));
                _messageSender.AppendLine(String.Format(StringTable.cTaskNotFullsVersion()));
                Progress.Report(Priority.Level4);
                return;
            }
            finally
            {
                // Runs on every path, including the early return, so the source is closed once the
                // loop ends.
                _importFileInfo.Window().Source().Close();
            }

            // Rejected rows are added to both the error count and the processed count. For
            // example, an importer at 8 processed and 0 errors, with 2 rejected rows, ends at 10
            // processed and 2 errors.
            reporter.SetErrorCount(reporter.GetErrorCount() + errorCount);
            reporter.SetProcessedCount(reporter.GetProcessedCount() + errorCount);

            // Finish is wrapped in separator lines. If it throws, the error goes to the log and
            // the message writer and is not rethrown.
            try
            {
                _messageSender.AppendLine(StringTable.cTaskSeparator());
                reporter.Finish();
                _messageSender.AppendLine(StringTable.cTaskSeparator());
            }
            catch (System.Exception err)
            {
                _messageSender.AppendLine(StringTable.cTaskSeparator());
                _messageSender.AppendLine(StringTable.cTaskSaveErrored());
                _messageSender.AppendLine(err.Message);

                _log.Error(err.Message, err);
                _messageSender.AppendLine(StringTable.cTaskSeparator());
            }
        }

        /// <summary>
        /// Это свойство возвращающее текст.
        /// </summary>
        /// <value>Текст.</value>
        public System.String Status
        {
            get
            {
                // Returns the path of the log file, not the message text itself.
                return _messageSender.GetLogFilePath();
            }
        }

        /// <summary>
        /// Освобождает все ресурсы используемые текущим экземпляром класса <see cref="ImportJob"/>.
        /// </summary>
        public void Dispose()
        {
            // Only clears the two references. The source is closed earlier, by ProcessRows or by
            // Start when no cursor is found.
            _importFileInfo = null;
            _worksheetReader = null;
        }
    }
}
