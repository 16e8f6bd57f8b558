/*
 * Imports a data file on a worker thread. RunImport loads the file into a case bundle, gives it
 * new ids, the owner id and the user, then works on a deep copy: it merges that copy into the
 * database and persists the tables inside one transaction, updating progress and a message log
 * along the way. StartWorker runs RunImport with a fresh stop event. Stop rolls back any open
 * transaction and aborts the thread. The id getters return values that RunImport sets after
 * loading.
 */
using AmaCore;
using App.Appointments;
using App.Core2;
using App.Data4;
using App.Resources;
using App.Storage;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;

namespace App.Import
{
     [ComVisible(true)]
     public class FieldSpec : ReportWorker
     {
          private readonly Guid _ownerId;

          private Guid _sessionId;

          private Guid _firstRecordId;

          private Guid _caseId;

          private readonly LogFileWriter _messageLog = new LogFileWriter();

          private readonly string _filePath;

          private readonly GARTARO.Domain.User _user;

          private readonly FlagSet _flags = new FlagSet();

          /// <summary>
          /// The bundle as loaded from the file; _bundleCopy is the deep copy that gets merged, and
          /// both go to PersistTables.
          /// </summary>
          private CaseBundle _loadedBundle;

          private CaseBundle _bundleCopy;

          /// <summary>
          /// Replaced on each StartWorker and passed to the worker, which closes it after a
          /// successful save.
          /// </summary>
          private ManualResetEvent _stopEvent = new ManualResetEvent(false);

          /// <summary>
          /// Shared between the worker and Stop, so that Stop can roll back a save in progress.
          /// </summary>
          private IDbTransaction _transaction;

          private static readonly ILog Logger = LogManager.GetLogger(typeof(FieldSpec));

          public GARTARO.Domain.User GetUser()
          {
               return _user;
          }

          public Guid ReadLastSequence()
          {
               return _ownerId;
          }

          public Guid GetProcessedCount()
          {
               return _sessionId;
          }

          public Guid GetFirstRecordId()
          {
               return _firstRecordId;
          }

          public Guid GetParentId()
          {
               return _caseId;
          }

          [SpecialName]
          private FlagSet GetFlags()
          {
               return _flags;
          }

          [SpecialName]
          private CaseBundle GetBundleCopy()
          {
               return _bundleCopy;
          }

          public FieldSpec(Guid ownerId, GARTARO.Domain.User user, string filePath, FlagSet flags)
          {
               _ownerId = ownerId;
               _user = user;
               _flags = flags;
               _filePath = filePath;
          }

          /// <summary>
          /// Starts RunImport with a new stop event, then blocks the caller for one second.
          /// </summary>
          public void StartWorker()
          {
               WorkThread = new Thread(RunImport);
               _stopEvent = new ManualResetEvent(false);
               WorkThread.Start(_stopEvent);
               Thread.Sleep(1000);
          }

          /// <summary>
          /// Resets the event, switches progress, rolls back and aborts the worker. Reset throws
          /// ObjectDisposedException once the worker has closed the event after a successful
          /// import, and that exception is ignored.
          /// </summary>
          public void Stop()
          {
               try
               {
                    _stopEvent.Reset();
               }
               catch (ObjectDisposedException)
               {
               }
               Progress.Style(Priority.Level2);
               Progress.IsEnabled = true;
               RollbackTransaction();
               if (WorkThread != null)
               {
                    WorkThread.Abort();
               }
          }

          /// <summary>
          /// Progress goes 10, 40, 70, 100 across the read, merge and save steps. Any exception
          /// ends in the outer catch, which sets the error progress style, shows and logs the
          /// message, and records it in the message log.
          /// </summary>
          public void RunImport(object state)
          {
               try
               {
                    ManualResetEvent stopEvent = (ManualResetEvent)state;
                    Logger.Info(StringTable.ImportStartedMessage());
                    Logger.Info(StringTable.EmptyText());
                    _messageLog.AppendLine(StringTable.ImportStartedMessage());
                    _messageLog.AppendLine(StringTable.EmptyText());
                    // A missing file is logged and ends with the finished style, without touching
                    // the database.
                    if (!File.Exists(_filePath))
                    {
                         Logger.Info(StringTable.FileNotFoundPrefix() + _filePath);
                         Logger.Info(StringTable.EmptyText());
                         Logger.Info(StringTable.ImportFinishedMessage());
                         _messageLog.AppendLine(StringTable.FileNotFoundPrefix() + _filePath);
                         _messageLog.AppendLine(StringTable.EmptyText());
                         _messageLog.AppendLine(StringTable.ImportFinishedMessage());
                         Progress.Style(Priority.Level4);
                    }
                    else
                    {
                         Progress.Style(Priority.Level0);
                         Progress.Count(10);
                         Logger.Info(StringTable.ReadingFileMessage());
                         _loadedBundle = XmlDataImporter.LoadDocument(_filePath, GetFlags());
                         // New bundle and session ids, the owner id as parent and the current user
                         // are set before the copy is made.
                         _loadedBundle.Id(Guid.NewGuid());
                         _loadedBundle.ParentId(ReadLastSequence());
                         _loadedBundle.SessionId(Guid.NewGuid());
                         _loadedBundle.CurrentUser(GetUser());
                         _bundleCopy = _loadedBundle.DeepCopy();
                         _caseId = _bundleCopy.Id();
                         _sessionId = _bundleCopy.SessionId();
                         // Expects at least one demand in the loaded data.
                         _firstRecordId = _bundleCopy.DemandData().Demands[0].Id;
                         Logger.Info(StringTable.FileReadMessage());
                         Progress.Count(checked(Progress.Count() + 30));
                         Logger.Info(StringTable.MergingMessage());
                         XmlDataImporter.MergeIntoDatabase(GetBundleCopy(), GetFlags());
                         Logger.Info(StringTable.MergedMessage());
                         Progress.Count(checked(Progress.Count() + 30));
                         Logger.Info(StringTable.SavingMessage());
                         try
                         {
                              // Only the persisting step runs in the transaction; on failure it is
                              // rolled back and the exception is rethrown to the outer catch.
                              _transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                              XmlDataImporter.PersistTables(GetBundleCopy(), _loadedBundle, GetFlags(), _transaction);
                              _transaction.Commit();
                         }
                         catch (Exception ex)
                         {
                              ProjectData.SetProjectError(ex);
                              RollbackTransaction();
                              throw;
                         }

                         Logger.Info(StringTable.SavedMessage());
                         Progress.Count(checked(Progress.Count() + 30));
                         stopEvent.Close();
                         Progress.Style(Priority.Level4);
                         Logger.Info(StringTable.ImportFinishedMessage());
                         _messageLog.AppendLine(StringTable.EmptyText());
                         _messageLog.AppendLine(StringTable.ImportFinishedMessage());
                    }
               }
               catch (Exception ex)
               {
                    ProjectData.SetProjectError(ex);
                    Progress.Style(Priority.Level1);
                    Progress.Caption(ex.Message);
                    Logger.Error(StringTable.ImportFailedMessage(), ex);
                    _messageLog.AppendLine(StringTable.ErrorHeaderMessage());
                    _messageLog.AppendLine(ex.Message);
                    MessageDisplay.ShowExceptionDialog(string.Format(StringTable.ImportFailedFormat(), ex.Message), ex, null);
                    ProjectData.ClearProjectError();
               }
          }

          /// <summary>
          /// Rolls back and clears the transaction if one is open; any error from the rollback is
          /// swallowed so the caller carries on.
          /// </summary>
          private void RollbackTransaction()
          {
               try
               {
                    _transaction?.Rollback();
                    _transaction = null;
               }
               catch (Exception ex)
               {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
               }
          }
     }
}
