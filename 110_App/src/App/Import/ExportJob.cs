/*
 * Runs an XML export on a background thread and reports its state through the WorkThread and
 * Progress members inherited from ReportWorker. GetProcessedCount starts RunExport, which opens
 * the output file and passes it to XmlExporter.ExportDocument with ReportProgress as the progress
 * callback. Progress.Style moves from Level0 to Level4 on success, or to Level1 on failure. Cancel
 * and ReadLastSequence close the shared writer from the calling thread, and Cancel also aborts the
 * worker.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using AmaCore;
using App.Appointments;
using App.Core2;
using App.Resources;
using App.Storage;
using log4net;
namespace App.Import
{
    [ComVisible(true)]
    public class ExportJob : ReportWorker
    {
        private string _exchangeDirectory;
        private LogFileWriter _ReportPrinter;
        private XmlWriter _Writer;
        private Guid m_ID;
        private Guid m_ParentID;
        private Guid m_TypeID;
        /// <summary>
        /// Passed to the worker as its state. RunExport closes it on success and Cancel resets it.
        /// </summary>
        private ManualResetEvent _PartialParsedFilled;
        private string _FileName;
        private bool atomic;
        private readonly ReportFlags _importParams;

        private ReportFlags Parameters
        {
            get { return _importParams; }
        }
        private static readonly ILog _LOG = LogManager.GetLogger(typeof(ExportJob));

        public ExportJob(
            Guid id, Guid parentID, Guid typeID, 
            string fileName, string directExchangeFolder, ReportFlags importParams, 
            bool isAtomic = false)
        {
            _ReportPrinter = new LogFileWriter();
            _PartialParsedFilled = new ManualResetEvent(false);
            _importParams = new ReportFlags();
            m_ID = id;
            m_ParentID = parentID;
            m_TypeID = typeID;
            _FileName = fileName;
            _exchangeDirectory = directExchangeFolder;
            _importParams = importParams;
            atomic = isAtomic;
        }

        public void ReadLastSequence()
        {
            _Writer.Close();
            m_ParentID = Guid.Empty;
            m_ID = Guid.Empty;
            m_TypeID = Guid.Empty;
        }

        public void GetProcessedCount()
        {
            // Each call creates a new thread and a new event, then blocks the calling thread for
            // 1.5 seconds before returning.
            WorkThread = new Thread(new ParameterizedThreadStart(RunExport));
            _PartialParsedFilled = new ManualResetEvent(false);
            WorkThread.Start(_PartialParsedFilled);
            Thread.Sleep(1500);
        }

        public void Cancel(Form exchangeForm)
        {
            // The writer is closed before the abort, and the abort then reaches RunExport as a
            // ThreadAbortException, which it swallows.
            _PartialParsedFilled.Reset();
            _Writer.Close();
            Progress.Style = Priority.Level2;
            Progress.IsEnabled = true;
            WorkThread.Abort();
        }

        /// <summary>
        /// Serves as the ExportDocument callback. Non-empty text is logged, and only positive
        /// deltas are added to Progress.Count, so zero or negative values change nothing.
        /// </summary>
        public void ReportProgress(string text=null, int delta=0)
        {
            if(!string.IsNullOrEmpty(text))
                _LOG.Info(text);

            if (Progress != null && delta > 0)
            {
                Progress.Count += delta;
            }
        }

        public void RunExport(object state)
        {
            try
            {
                ManualResetEvent wait = (ManualResetEvent)state;
                // A job whose Style is already Level4 does nothing here, but the finally block
                // still writes the end lines.
                if (Progress.Style.ToString() == Priority.Level4.ToString())
                    return;
                
                _ReportPrinter.AppendLine(CResources._Success_OutputDescript[ 2 ] );
                _LOG.Info( CResources._Success_OutputDescript_Log[ 2 ] );
                _ReportPrinter.AppendLine(CResources._End_OutputDescript);
                
                // Fragment conformance lets the exporter write several top-level elements, or
                // none, without the writer throwing.
                var xws = new XmlWriterSettings
                {
                    Indent = true,
                    ConformanceLevel = ConformanceLevel.Fragment
                };
                _Writer = XmlWriter.Create(_FileName, xws);
                Progress.Style = Priority.Level0;
                // The count starts at 4 and grows by the deltas passed to ReportProgress during
                // the export.
                Progress.Count = 4;
                
                XmlExporter.ExportDocument(_Writer, Parameters, m_ID, m_ParentID, m_TypeID, 
                                    atomic, _exchangeDirectory, ReportProgress);

                _Writer.Close();
                Progress.Style = Priority.Level4;
                wait.Close();
                _LOG.Info(CResources._End_OutputDescript_Log);
            }
            catch (ThreadAbortException)
            {
            }
            catch (Exception e)
            {
                // Failures other than an abort set Style to Level1, log the exception, copy its
                // message into the report and then abort the worker thread itself.
                Progress.Style = Priority.Level1;
                _LOG.Error(CResources._Error_OutputDescript_Log, e);
                _ReportPrinter.AppendLine(CResources._Error_OutputDescript);
                _ReportPrinter.AppendLine(e.Message);
                WorkThread.Abort();
            }
            finally
            {
                // The finally block runs on every path, including the early return and an abort,
                // so the end lines are always written. On success the end log line appears twice.
                _LOG.Info(CResources._End_OutputDescript_Log);
                _ReportPrinter.AppendLine(CResources._End_OutputDescript);
                _ReportPrinter.AppendLine(CResources._End_OutputDescript_Log);
            }
        }
    }
}
