/*
 * Runs a backup-and-cleanup job behind a progress window: Execute shows a log form and drives a
 * BackgroundWorker whose OnDoWork takes a lock file and then runs up to three steps in order,
 * which are an external transfer process, closing included procedures, and exporting, zipping and
 * closing excluded ones. Each step writes through WriteLog, which mirrors messages to the form and
 * to a temporary log file that is copied into a dated log folder at the end. OnRunWorkerCompleted
 * turns the collected result into a queued document, a message and config flags.
 * RunTransferProcess is shared with Launch, which starts the same executable interactively; in
 * silent mode its standard output is queued and drained into the log by a background thread.
 */
using System;
using System.Collections.Concurrent;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using AmaCore;
using App.Calendar2;
using App.DocumentScanning;
using App.Resources;
using log4net;

namespace App.Mail.Tracking
{
	public class BackupRunner
	{
		/// <summary>
		/// Outcome handed from OnDoWork to OnRunWorkerCompleted through the DoWork event's Result.
		/// </summary>
		private class BackupResult
		{
			public bool Succeeded { get; set; }

			public string Summary { get; set; }

			public Form Window { get; set; }

			/// <summary>
			/// Starts as the temporary log path and is replaced by the copied log's final path once
			/// the copy succeeds; it is passed to the processes started after a failure.
			/// </summary>
			public string OutputPath { get; set; }

			/// <summary>
			/// Step reported by the transfer process; keeps the default ProcessingStep value when
			/// the transfer step is skipped.
			/// </summary>
			public ProcessingStep Result { get; set; }
		}

		public BackupRunner(IConnectionProvider connectionProvider, Guid? lastProcessLogGuid)
		{
			this.connectionProvider = connectionProvider;
			this.lastProcessLogGuid = lastProcessLogGuid;
		}

		/// <summary>
		/// Blocks the caller until the background job finishes while pumping messages, so the log
		/// form keeps updating and its close button can request cancellation.
		/// </summary>
		public void Execute(GuidSelection selection)
		{
			// On a Postgres connection the transfer step is switched off in the selection, so only
			// the procedure steps can run.
			if (DatabaseHelpers.IsPostgres(this.connectionProvider.Connection()))
			{
				selection.SetIsEnabled(false);
			}
			BackgroundWorker worker = new BackgroundWorker();
			try
			{
				this.logForm = new LogForm(StringTable.Cpw(), true);
				this.logForm.StartPosition = FormStartPosition.CenterScreen;
				using (worker)
				{
					using (this.logForm)
					{
						worker.WorkerSupportsCancellation = true;
						worker.DoWork += this.OnDoWork;
						worker.RunWorkerCompleted += this.OnRunWorkerCompleted;
						this.logForm.Show(selection.GetOwner());
						this.logForm.WriteLog(StringTable.CpX());
						// Closing the form while work runs does not close it: the handler asks the
						// worker to cancel, logs that, disables the buttons and vetoes the close,
						// so the form stays open until the loop below ends.
						EventHandler<CancelEventArgs> cancelHandler = (sender, e) =>
						{
							worker?.CancelAsync();
							this.WriteLog(StringTable.EFa());
							this.logForm.SetButtonsEnabled(false);
							e.Cancel = true;
						};
						this.logForm.AddClosingHandler(cancelHandler);
						worker.RunWorkerAsync(selection);
						// The completion event is posted to this thread's message queue, so
						// pumping messages here lets it run, which is what clears IsBusy and lets
						// the form repaint and accept a cancel.
						while (worker.IsBusy)
						{
							Application.DoEvents();
						}
						// The cancel handler is detached before Close, because otherwise it would
						// veto this close too.
						this.logForm.RemoveClosingHandler(cancelHandler);
						worker.DoWork -= this.OnDoWork;
						worker.RunWorkerCompleted -= this.OnRunWorkerCompleted;
						this.logForm.Close();
					}
				}
			}
			finally
			{
				// Runs even when showing the form or the worker throws, so the form is released
				// and the provider's EndWork is called on every exit.
				if (this.logForm != null)
				{
					this.logForm.Dispose();
				}
				this.logForm = null;
				this.connectionProvider.EndWork();
			}
		}

		/// <summary>
		/// Runs on the worker thread. The lock file must be held before any work, and each step is
		/// followed by a cancellation check, so a cancel skips the remaining steps but still
		/// reaches the finally block that releases the lock and files the log.
		/// </summary>
		private void OnDoWork(object sender, DoWorkEventArgs e)
		{
			GuidSelection selection = e.Argument as GuidSelection;
			BackgroundWorker worker = sender as BackgroundWorker;
			if (worker == null)
			{
				return;
			}
			// The result is attached before anything can fail, so the completion handler sees it
			// even after an early return.
			BackupResult result = new BackupResult();
			e.Result = result;
			StringBuilder errors = new StringBuilder();
			DateTime startTime = DateTime.Now;
			FileStream lockStream = null;
			string lockFilePath = null;
			string tempLogPath = null;
			try
			{
				tempLogPath = Path.Combine(Path.GetTempPath(), string.Format(StringTable.Cpx(), Guid.NewGuid()));
				result.OutputPath = tempLogPath;
				this.logWriter = new StreamWriter(tempLogPath);
				// CreateLockFile opens this file with no sharing, so a second run trying to create
				// it while the stream is held fails and returns here with a failed result.
				lockFilePath = Path.Combine(AppConfig.GetInstance().ActiveFolder(), StringTable.F());
				this.WriteLog(StringTable.CpY());
				try
				{
					lockStream = this.CreateLockFile(lockFilePath);
					this.WriteLog(StringTable.Cpy());
				}
				catch (Exception ex)
				{
					log.Error(StringTable.CpZ(), ex);
					string message = StringTable.Cpz() + ex.Message + StringTable.CQA();
					this.WriteLog(message);
					result.Summary = StringTable.CQa();
					result.Succeeded = false;
					return;
				}
				this.WriteLog(StringTable.CQB());
				this.connectionProvider.Commit();
				this.WriteLog(StringTable.CQb());
				this.WriteLog(StringTable.CQC());
				this.connectionProvider.Rollback();
				this.WriteLog(StringTable.CQc());
				if (this.CheckCancelled(worker, e))
				{
					return;
				}
				// Returns 0 when the transfer step is disabled, so a skipped transfer counts as
				// passing below.
				int exitCode = this.RunTransferStep(selection, worker, errors, result);
				if (this.CheckCancelled(worker, e))
				{
					return;
				}
				ProcedureService procedureService = new ProcedureService(this.connectionProvider.Connection());
				bool closedAll = this.CloseProcedures(selection, worker, procedureService, errors);
				if (this.CheckCancelled(worker, e))
				{
					return;
				}
				bool archivedAll = this.ArchiveProcedures(selection, worker, procedureService, errors);
				if (this.CheckCancelled(worker, e))
				{
					return;
				}
				// The switch date is saved if at least one step that actually ran succeeded; e.g.
				// transfer disabled, all included IDs closed and archiving failing still saves it.
				bool anyDone = (selection.GetIsEnabled() && exitCode == 0) || (selection.HasIncludedIds() && closedAll) || (selection.HasExcludedIds() && archivedAll);
				if (anyDone)
				{
					try
					{
						// A failure here is only logged and does not change the result.
						procedureService.SaveSwitchDate(DateTime.Now);
					}
					catch (Exception ex)
					{
						log.Error(StringTable.CQD(), ex);
					}
				}
				// Success needs all three steps to pass; a disabled transfer or an empty ID list
				// counts as passing.
				result.Succeeded = exitCode == 0 && closedAll && archivedAll;
				result.Summary = errors.ToString();
			}
			finally
			{
				// Runs on every exit including the early returns: release the lock, write a
				// closing line, close the writer, then move the log.
				try
				{
					this.ReleaseLockFile(lockStream, lockFilePath);
				}
				catch (Exception ex)
				{
					log.Error(StringTable.CQd(), ex);
				}
				if (worker.CancellationPending)
				{
					this.WriteLog(StringTable.CQE());
				}
				else
				{
					this.WriteLog(StringTable.CQe());
				}
				// The writer is nulled here so any later WriteLog call only reaches the form.
				if (this.logWriter != null)
				{
					this.logWriter.Close();
					this.logWriter.Dispose();
					this.logWriter = null;
				}
				// The log is copied and then deleted; if folder creation or the copy fails, the
				// error is only logged and OutputPath keeps the temporary path.
				if (tempLogPath != null && File.Exists(tempLogPath))
				{
					try
					{
						string logFileName = this.BuildLogFileName(startTime);
						string logFolder = this.BuildLogFolder(startTime);
						Directory.CreateDirectory(logFolder);
						string logFilePath = Path.Combine(logFolder, logFileName);
						// File.Copy without overwrite throws when a log of the same name already
						// exists in the folder.
						File.Copy(tempLogPath, logFilePath);
						result.OutputPath = logFilePath;
						File.Delete(tempLogPath);
					}
					catch (Exception ex)
					{
						string message = StringTable.CQF() + tempLogPath + StringTable.CQA();
						log.Error(message, ex);
					}
				}
			}
		}

		/// <summary>
		/// Takes CancelEventArgs because DoWorkEventArgs derives from it; setting Cancel makes the
		/// completion handler see a cancelled run.
		/// </summary>
		private bool CheckCancelled(BackgroundWorker worker, CancelEventArgs e)
		{
			if (worker.CancellationPending)
			{
				e.Cancel = true;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Does nothing and returns 0 unless the selection's transfer flag is on.
		/// </summary>
		private int RunTransferStep(GuidSelection selection, BackgroundWorker worker, StringBuilder errors, BackupResult result)
		{
			int exitCode = 0;
			if (selection.GetIsEnabled())
			{
				try
				{
					this.WriteLog(StringTable.CQf());
					this.connectionProvider.BeginWork();
					this.WriteLog(StringTable.CQG());
					this.WriteLog(StringTable.CQg());
					// The transfer runs silently, so its output streams into the log, and
					// WaitForProcess polls this check to stop the process on cancel.
					Func<bool> cancelCheck = () => worker.CancellationPending;
					exitCode = this.RunTransferProcess(true, cancelCheck);
					if (worker.CancellationPending)
					{
						// On cancel the exit code is ignored and Initial is recorded.
						result.Result = ProcessingStep.Initial;
					}
					else
					{
						if (exitCode != 0)
						{
							errors.Append(this.DescribeExitCode(exitCode));
						}
						this.WriteLog(string.Format(StringTable.CQH(), errors, exitCode));
						// An exit code not defined in ProcessingStep is stored as -1 instead of
						// the raw number.
						bool isDefined = Enum.IsDefined(typeof(ProcessingStep), exitCode);
						result.Result = (ProcessingStep)(isDefined ? exitCode : -1);
					}
				}
				finally
				{
					// A ClearCache failure is only logged, so it never replaces an exception
					// already leaving the try block.
					try
					{
						this.connectionProvider.ClearCache();
					}
					catch (Exception ex)
					{
						log.Error(StringTable.CQh(), ex);
					}
				}
			}
			return exitCode;
		}

		/// <summary>
		/// Overrides each included procedure in turn; one failure is logged and the loop moves on.
		/// Returns true when no ID failed, including when there are none or the loop stops early on
		/// cancel.
		/// </summary>
		private bool CloseProcedures(GuidSelection selection, BackgroundWorker worker, ProcedureService procedureService, StringBuilder errors)
		{
			bool hasErrors = false;
			if (selection.HasIncludedIds())
			{
				this.WriteLog(StringTable.CQI());
				foreach (Guid id in selection.GetIncludedIds())
				{
					if (worker.CancellationPending)
					{
						return !hasErrors;
					}
					// Declared outside the try so the error text can name the procedure; it is
					// null if the lookup itself failed.
					CodePair procedure = null;
					try
					{
						procedure = procedureService.GetProcedureById(id);
						this.WriteLog(string.Format(StringTable.CQi(), procedure));
						procedureService.OverrideProcedure(id);
						this.WriteLog(string.Format(StringTable.CQJ(), procedure));
					}
					catch (Exception ex)
					{
						hasErrors = true;
						log.Error(string.Format(StringTable.CQj(), procedure), ex);
						this.WriteLog(string.Format(StringTable.CQK(), procedure));
						this.WriteLog(StringTable.CQk() + ex.Message);
					}
				}
				this.WriteLog(StringTable.CQL());
				if (hasErrors)
				{
					// A blank line separates this section from earlier text in the shared error
					// summary.
					if (errors.Length > 0)
					{
						errors.AppendLine().AppendLine();
					}
					errors.Append(StringTable.CQl());
				}
			}
			return !hasErrors;
		}

		/// <summary>
		/// For each excluded procedure: export it into its folder, zip that folder beside itself,
		/// close the procedure, then delete the folder. Any throw in that chain, including the
		/// rethrows below, marks the ID as failed and the loop continues with the next one.
		/// </summary>
		private bool ArchiveProcedures(GuidSelection selection, BackgroundWorker worker, ProcedureService procedureService, StringBuilder errors)
		{
			bool hasErrors = false;
			if (selection.HasExcludedIds())
			{
				this.QueueDocument(DocumentCode.ArchiveProcedures);
				// Progress messages from TryProcess go to the log through ReportProgress.
				Action<string, int> progress = new Action<string, int>(this.ReportProgress);
				this.WriteLog(StringTable.CQM());
				foreach (Guid id in selection.GetExcludedIds())
				{
					if (worker.CancellationPending)
					{
						return !hasErrors;
					}
					CodePair procedure = null;
					// One timestamp per procedure, so the export file and the zip name carry the
					// same date text.
					DateTime now = DateTime.Now;
					try
					{
						procedure = procedureService.GetProcedureById(id);
						this.WriteLog(string.Format(StringTable.CQm(), procedure));
						// The path returned for this ID is used as the export folder and created
						// if missing.
						string folderPath = this.connectionProvider.GetStatus(id);
						Directory.CreateDirectory(folderPath);
						DirectoryInfo folder = new DirectoryInfo(folderPath);
						string exportFileName = this.BuildArchiveFileName(procedure, now);
						string exportFilePath = Path.Combine(folder.FullName, exportFileName);
						if (File.Exists(exportFilePath))
						{
							File.Delete(exportFilePath);
						}
						// When TryProcess returns false only a log line is written; the ID is not
						// counted as failed.
						if (this.connectionProvider.TryProcess(id, exportFilePath, progress))
						{
							this.WriteLog(string.Format(StringTable.CQN(), procedure));
							DirectoryInfo parent = folder.Parent;
							// Zip name is the folder name, separator, timestamp and suffix,
							// sanitized and placed in the parent folder.
							string zipName = folder.Name + StringTable.x() + now.ToString(StringTable.aVY()) + StringTable.Ts();
							zipName = CommonHelpers.SanitizeFileName(zipName);
							string zipPath = Path.Combine(parent.FullName, zipName);
							this.WriteLog(string.Format(StringTable.CQn(), procedure));
							try
							{
								// With includeBaseDirectory false the folder's contents sit at the
								// zip root; CreateFromDirectory throws if the zip path already
								// exists.
								ZipFile.CreateFromDirectory(folder.FullName, zipPath, CompressionLevel.Optimal, false);
								this.WriteLog(string.Format(StringTable.CQO(), procedure));
							}
							catch (Exception)
							{
								this.WriteLog(string.Format(StringTable.CQo(), procedure));
								throw;
							}
							// Closing and deleting happen only once the zip exists, so the folder
							// is not removed without an archive.
							if (File.Exists(zipPath))
							{
								this.WriteLog(string.Format(StringTable.CQP(), procedure));
								try
								{
									procedureService.CloseProcedure(id);
									this.WriteLog(string.Format(StringTable.CQp(), procedure));
								}
								catch (Exception)
								{
									this.WriteLog(string.Format(StringTable.CQQ(), procedure));
									throw;
								}
								this.WriteLog(string.Format(StringTable.CQq(), procedure));
								try
								{
									// Attributes are reset to Normal first because a recursive
									// Directory.Delete fails on read-only files.
									foreach (FileInfo fileInfo in folder.GetFiles(StringTable.Oc(), SearchOption.AllDirectories))
									{
										fileInfo.Attributes = FileAttributes.Normal;
									}
									this.DeleteDirectory(folder.FullName);
									this.WriteLog(string.Format(StringTable.CQR(), procedure));
								}
								catch (Exception)
								{
									this.WriteLog(string.Format(StringTable.CQr(), procedure));
									throw;
								}
							}
						}
						else
						{
							this.WriteLog(string.Format(StringTable.CQS(), procedure));
						}
					}
					catch (Exception ex)
					{
						log.Error(string.Format(StringTable.CQs(), procedure), ex);
						hasErrors = true;
					}
				}
				this.WriteLog(StringTable.CQT());
				if (hasErrors)
				{
					if (errors.Length > 0)
					{
						errors.AppendLine().AppendLine();
					}
					errors.Append(StringTable.CQt());
				}
			}
			return !hasErrors;
		}

		/// <summary>
		/// Both parts of the code pair are sanitized with spaces turned into underscores, then
		/// joined with the date using the same separator as the zip name.
		/// </summary>
		private string BuildArchiveFileName(CodePair procedure, DateTime date)
		{
			string first = CommonHelpers.SanitizeFileName(procedure.GetFirst()).Replace(' ', '_');
			string second = CommonHelpers.SanitizeFileName(procedure.GetSecond()).Replace(' ', '_');
			string dateText = date.ToString(StringTable.aVY());
			return first + StringTable.x() + second + StringTable.x() + dateText + StringTable.Cai();
		}

		/// <summary>
		/// Up to four attempts in all, 50 ms apart, retrying only on IOException; e.g. attempts 0
		/// to 2 sleep and retry, attempt 3 rethrows. Other exceptions escape at once.
		/// </summary>
		private void DeleteDirectory(string path)
		{
			int maxRetries = 3;
			for (int attempt = 0; attempt <= maxRetries; attempt++)
			{
				try
				{
					Directory.Delete(path, true);
					break;
				}
				catch (IOException)
				{
					if (attempt >= maxRetries)
					{
						throw;
					}
					Thread.Sleep(50);
				}
			}
		}

		private string BuildLogFileName(DateTime date)
		{
			return string.Format(StringTable.Cpx(), date.ToString(StringTable.CQU()));
		}

		/// <summary>
		/// Log folder is a subfolder of the active folder named by the start date; OnDoWork creates
		/// it before copying.
		/// </summary>
		private string BuildLogFolder(DateTime date)
		{
			return Path.Combine(AppConfig.GetInstance().ActiveFolder(), StringTable.CQu(), date.ToString(StringTable.CQV()));
		}

		/// <summary>
		/// Called from the worker and the output-reader thread as well as the UI thread.
		/// ObjectDisposedException is swallowed so a writer closed between the null check and the
		/// write does not break logging.
		/// </summary>
		private void WriteLog(string message)
		{
			this.logForm.WriteLog(message);
			if (this.logWriter != null)
			{
				try
				{
					this.logWriter.WriteLine(StringTable.CQv(), DateTime.Now.ToString(StringTable.c()), message);
				}
				catch (ObjectDisposedException)
				{
				}
			}
		}

		/// <summary>
		/// Runs on the UI thread after the job; errors are only logged and a cancelled run shows
		/// nothing.
		/// </summary>
		private void OnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			if (e.Error != null)
			{
				log.Error(StringTable.CQW(), e.Error);
				return;
			}
			if (e.Cancelled)
			{
				return;
			}
			BackgroundWorker worker = sender as BackgroundWorker;
			if (worker == null || worker.CancellationPending)
			{
				return;
			}
			BackupResult result = e.Result as BackupResult;
			if (result == null)
			{
				return;
			}
			// Queues a document for the transfer outcome whether or not the run succeeded.
			this.QueueStepDocument(result.Result);
			if (result.Succeeded)
			{
				MessageDisplay.ShowInformation(result.Window, StringTable.CQw());
				AppConfig config = AppConfig.GetInstance();
				DateTime now = DateTime.Now;
				// AddMonths clamps to the month's end, e.g. 31 January becomes 28 or 29 February;
				// on failure UseNextCheck is turned on instead.
				config.NextCheckDate = now.AddMonths(1);
				AppConfig.GetInstance().UseNextCheck = false;
				return;
			}
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendLine(result.Summary).AppendLine();
			stringBuilder.Append(StringTable.CQX());
			AppConfig.GetInstance().UseNextCheck = true;
			// If the user confirms, one process is started with the log path as its argument and
			// the log file itself is opened.
			if (MessageDisplay.ConfirmWarning(result.Window, stringBuilder.ToString()))
			{
				this.StartProcess(StringTable.BNG(), string.Format(StringTable.CQx(), result.OutputPath), StringTable.CQY());
				this.StartProcess(result.OutputPath, null, StringTable.CQy());
			}
		}

		/// <summary>
		/// Errors are logged, never thrown, using errorMessage when given; a null or empty
		/// arguments string starts the file without arguments.
		/// </summary>
		private void StartProcess(string fileName, string arguments = null, string errorMessage = null)
		{
			try
			{
				if (!string.IsNullOrEmpty(arguments))
				{
					Process.Start(fileName, arguments);
				}
				else
				{
					Process.Start(fileName);
				}
			}
			catch (Exception ex)
			{
				log.Error(string.IsNullOrEmpty(errorMessage) ? ex.Message : errorMessage, ex);
			}
		}

		/// <summary>
		/// DeleteOnClose removes the file when the stream closes; the file is also marked hidden.
		/// </summary>
		private FileStream CreateLockFile(string path)
		{
			FileStream result = File.Create(path, 1024, FileOptions.DeleteOnClose);
			File.SetAttributes(path, FileAttributes.Hidden);
			return result;
		}

		/// <summary>
		/// The explicit delete covers a file still present after closing; with a null path
		/// File.Exists returns false, so nothing is deleted.
		/// </summary>
		private void ReleaseLockFile(FileStream stream, string path)
		{
			if (stream != null)
			{
				stream.Close();
				stream.Dispose();
			}
			if (File.Exists(path))
			{
				File.Delete(path);
			}
		}

		/// <summary>
		/// Builds user-facing text for an exit code: a heading line followed by text chosen by
		/// step; an undefined code falls to default, where the enum formats as its number.
		/// </summary>
		private string DescribeExitCode(int exitCode)
		{
			ProcessingStep step = (ProcessingStep)exitCode;
			// Compares against the enum's zero value, which gets its own short text without the
			// heading.
			if (step == 0)
			{
				return StringTable.CQZ();
			}
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendLine(StringTable.CQz());
			switch (step)
			{
			case ProcessingStep.Acknowledged:
				stringBuilder.Append(StringTable.CqA());
				break;
			case ProcessingStep.Unspecified:
			case ProcessingStep.Prepared:
			case ProcessingStep.Submitted:
				stringBuilder.Append(StringTable.Cqa());
				break;
			case ProcessingStep.Validated:
				stringBuilder.Append(StringTable.CqB());
				break;
			case ProcessingStep.Approved:
				stringBuilder.AppendLine(StringTable.Cqb());
				// This case appends the active database path to the message.
				stringBuilder.AppendFormat(StringTable.CqC(), AppConfig.GetInstance().ActiveDatabasePath());
				break;
			case ProcessingStep.Rejected:
				stringBuilder.Append(StringTable.Cqc());
				stringBuilder.AppendLine(StringTable.CqD());
				break;
			case ProcessingStep.Archived:
				stringBuilder.Append(StringTable.Cqd());
				stringBuilder.Append(StringTable.CqE());
				break;
			case ProcessingStep.Cancelled:
				stringBuilder.Append(StringTable.Cqe());
				stringBuilder.Append(StringTable.CqF());
				break;
			case ProcessingStep.Queued:
				stringBuilder.Append(StringTable.Cqf());
				stringBuilder.AppendFormat(StringTable.CqG(), StringTable.aTS());
				stringBuilder.Append(StringTable.Cqg());
				break;
			case ProcessingStep.Dispatched:
				stringBuilder.Append(StringTable.CqH());
				break;
			case ProcessingStep.Completed:
				stringBuilder.Append(StringTable.Cqh());
				break;
			default:
				stringBuilder.AppendFormat(StringTable.CqI(), step);
				break;
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Interactive entry point: refused on Postgres, otherwise opens the connection and runs
		/// the transfer executable with a visible window and no cancel check. A missing executable
		/// shows a warning; other failures are logged and shown.
		/// </summary>
		public void Launch()
		{
			IWin32Window owner = Application.OpenForms[Application.OpenForms.Count - 1];
			if (DatabaseHelpers.IsPostgres(this.connectionProvider.Connection()))
			{
				string message = StringTable.Cqi();
				MessageDisplay.ShowWarning(owner, message);
				return;
			}
			this.connectionProvider.Open();
			bool silent = false;
			try
			{
				int exitCode = this.RunTransferProcess(silent, null);
				log.DebugFormat(StringTable.CqJ(), exitCode);
			}
			catch (FileNotFoundException)
			{
				MessageDisplay.ShowWarning(owner, StringTable.Cqj());
			}
			catch (Exception ex)
			{
				MessageDisplay.LogAndShowError(owner, StringTable.CqK(), ex);
			}
		}

		/// <summary>
		/// Starts the executable from the base directory with a log-file argument and the active
		/// database path; silent adds a flag, hides the window and redirects standard output.
		/// Standard input is always redirected so RequestStop can write to it. Returns the exit
		/// code, or throws FileNotFoundException when the executable is absent.
		/// </summary>
		private int RunTransferProcess(bool silent, Func<bool> cancelCheck = null)
		{
			if (cancelCheck == null)
			{
				// A null check means the run is never cancelled.
				cancelCheck = () => false;
			}
			string logArgument = this.BuildLogArgument();
			string databasePath = AppConfig.GetInstance().ActiveDatabasePath();
			string baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
			log.DebugFormat(StringTable.Cqk(), baseDirectory);
			string exePath = Path.Combine(baseDirectory, StringTable.CqL());
			ProcessStartInfo processStartInfo = new ProcessStartInfo();
			processStartInfo.WorkingDirectory = baseDirectory;
			processStartInfo.FileName = exePath;
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendFormat(StringTable.Cql(), logArgument);
			stringBuilder.AppendFormat(StringTable.CqM(), databasePath);
			if (silent)
			{
				stringBuilder.Append(StringTable.Cqm());
			}
			processStartInfo.Arguments = stringBuilder.ToString();
			processStartInfo.UseShellExecute = false;
			processStartInfo.CreateNoWindow = silent;
			processStartInfo.LoadUserProfile = true;
			processStartInfo.RedirectStandardOutput = silent;
			processStartInfo.RedirectStandardInput = true;
			if (File.Exists(exePath))
			{
				Process process = null;
				if (silent)
				{
					// The queue must exist and the flag be set before the reader thread starts,
					// because ProcessOutputQueue reads the queue once and exits when it is null or
					// the flag is off.
					this.StartOutputCapture();
					new Thread(new ThreadStart(this.ProcessOutputQueue))
					{
						IsBackground = true
					}.Start();
					process = Process.Start(processStartInfo);
					process.BeginOutputReadLine();
					process.OutputDataReceived += this.OnOutputDataReceived;
					this.WaitForProcess(process, cancelCheck);
					// Clearing the flag ends the reader thread's loop; lines still queued at that
					// point are not written.
					this.StopOutputCapture();
				}
				else
				{
					process = Process.Start(processStartInfo);
					this.WaitForProcess(process, cancelCheck);
				}
				// Nulled so a later StartOutputCapture does not throw and late output events are
				// dropped.
				this.outputQueue = null;
				return process.ExitCode;
			}
			throw new FileNotFoundException(StringTable.Cqj());
		}

		/// <summary>
		/// Polls every 200 ms; the stop sequence is sent at most once, then waiting continues until
		/// exit. Exceptions are logged and swallowed.
		/// </summary>
		private void WaitForProcess(Process process, Func<bool> cancelCheck)
		{
			bool stopRequested = false;
			try
			{
				while (!process.HasExited)
				{
					if (!stopRequested && cancelCheck())
					{
						this.RequestStop(process);
						stopRequested = true;
						if (process.HasExited)
						{
							break;
						}
					}
					process.WaitForExit(200);
				}
			}
			catch (Exception ex)
			{
				log.Error(StringTable.CqN(), ex);
			}
		}

		/// <summary>
		/// Escalates: write a command to standard input and close it, wait 400 ms, kill matching
		/// leftover processes, wait 400 ms more, then ask the main window to close. Any failure is
		/// logged.
		/// </summary>
		private void RequestStop(Process process)
		{
			try
			{
				process.StandardInput.Write(StringTable.Q());
				process.StandardInput.Flush();
				process.StandardInput.Close();
				process.WaitForExit(400);
				this.KillLeftoverProcesses();
				process.WaitForExit(400);
				if (!process.HasExited)
				{
					process.CloseMainWindow();
				}
			}
			catch (Exception ex)
			{
				log.Error(StringTable.Cqn(), ex);
			}
		}

		/// <summary>
		/// Kills only processes of this name whose main module has the expected name and lives in
		/// this application's base directory; the folder comparison ignores case and trailing
		/// slashes. Errors reading one process are logged and the loop continues.
		/// </summary>
		private void KillLeftoverProcesses()
		{
			Process[] processes = null;
			try
			{
				processes = Process.GetProcessesByName(StringTable.CqO());
			}
			catch (Exception ex)
			{
				log.Error(StringTable.Cqo(), ex);
			}
			if (processes != null)
			{
				foreach (Process process in processes)
				{
					try
					{
						if (process.HasExited)
						{
							continue;
						}
						ProcessModule processModule = process.MainModule;
						string directoryName = Path.GetDirectoryName(processModule.FileName);
						string baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
						bool sameFolder = directoryName != null && string.Equals(directoryName.TrimEnd('\\', '/'), baseDirectory.TrimEnd('\\', '/'), StringComparison.OrdinalIgnoreCase);
						if (processModule.ModuleName == StringTable.CqP() && sameFolder)
						{
							process.Kill();
						}
					}
					catch (Exception ex)
					{
						log.Error(StringTable.Cqp(), ex);
					}
				}
			}
		}

		/// <summary>
		/// Raised on a thread-pool thread; it only queues the line, including the null sent at end
		/// of output, and leaves log writes to ProcessOutputQueue.
		/// </summary>
		private void OnOutputDataReceived(object sender, DataReceivedEventArgs e)
		{
			if (this.outputQueue != null)
			{
				this.outputQueue.Enqueue(e.Data);
			}
		}

		/// <summary>
		/// Throws if a capture is already active; the queue is only cleared at the end of
		/// RunTransferProcess.
		/// </summary>
		private void StartOutputCapture()
		{
			if (this.outputQueue != null)
			{
				throw new InvalidOperationException(StringTable.CqQ());
			}
			this.outputQueue = new ConcurrentQueue<string>();
			this.isCapturingOutput = true;
		}

		private void StopOutputCapture()
		{
			this.isCapturingOutput = false;
		}

		/// <summary>
		/// Drains the queue on its own background thread, sleeping 100 ms whenever it is empty,
		/// until StopOutputCapture clears the flag.
		/// </summary>
		private void ProcessOutputQueue()
		{
			ConcurrentQueue<string> queue = this.outputQueue;
			while (this.isCapturingOutput && queue != null)
			{
				string message = null;
				if (queue.TryDequeue(out message))
				{
					this.WriteLog(string.Format(StringTable.LocalText483(), message));
				}
				else
				{
					Thread.Sleep(100);
				}
			}
		}

		private string BuildLogArgument()
		{
			// The log argument is a file in a subfolder of the active folder, named from the
			// current time.
			string folder = Path.Combine(AppConfig.GetInstance().ActiveFolder(), StringTable.Cqq());
			DateTime now = DateTime.Now;
			string fileName = string.Format(StringTable.CqR(), now.ToString(StringTable.Cqr()));
			return Path.Combine(folder, fileName);
		}

		/// <summary>
		/// Steps with no case here, such as Cancelled, Queued or an undefined value, queue nothing.
		/// </summary>
		private void QueueStepDocument(ProcessingStep step)
		{
			switch (step)
			{
			case ProcessingStep.Unspecified:
				this.QueueDocument(DocumentCode.BackupUnspecified);
				break;
			case ProcessingStep.Initial:
				this.QueueDocument(DocumentCode.BackupInitial);
				break;
			case ProcessingStep.Validated:
				this.QueueDocument(DocumentCode.BackupValidated);
				break;
			case ProcessingStep.Prepared:
				this.QueueDocument(DocumentCode.BackupPrepared);
				break;
			case ProcessingStep.Submitted:
				this.QueueDocument(DocumentCode.BackupSubmitted);
				break;
			case ProcessingStep.Acknowledged:
				this.QueueDocument(DocumentCode.BackupAcknowledged);
				break;
			case ProcessingStep.Approved:
				this.QueueDocument(DocumentCode.BackupApproved);
				break;
			case ProcessingStep.Rejected:
				this.QueueDocument(DocumentCode.BackupRejected);
				break;
			case ProcessingStep.Archived:
				this.QueueDocument(DocumentCode.BackupArchived);
				break;
			case ProcessingStep.Dispatched:
				this.QueueDocument(DocumentCode.BackupDispatched);
				break;
			case ProcessingStep.Completed:
				this.QueueDocument(DocumentCode.BackupCompleted);
				break;
			}
		}

		private void QueueDocument(DocumentCode code)
		{
			string text = StringTable.ao();
			string filterId = StringTable.ao();
			string restriction = StringTable.ao();
			ControlPersonCache.GetInstance().QueueSave(text, filterId, restriction, code);
		}

		/// <summary>
		/// Progress callback for TryProcess; the percentage is ignored and empty messages are
		/// skipped.
		/// </summary>
		private void ReportProgress(string message, int percent)
		{
			if (!string.IsNullOrEmpty(message))
			{
				this.WriteLog(StringTable.CqS() + message);
			}
		}

		private readonly IConnectionProvider connectionProvider;

		private static ILog log = LogManager.GetLogger(typeof(BackupRunner));

		/// <summary>
		/// Set only during a silent transfer run and shared by the output event handler and the
		/// reader thread, hence a concurrent queue.
		/// </summary>
		private ConcurrentQueue<string> outputQueue;

		/// <summary>
		/// Read by the reader thread without locking; cleared by StopOutputCapture.
		/// </summary>
		private bool isCapturingOutput;

		private Guid? lastProcessLogGuid;

		/// <summary>
		/// Set only inside OnDoWork; WriteLog writes to it only while non-null.
		/// </summary>
		private StreamWriter logWriter;

		/// <summary>
		/// Set only while Execute runs; WriteLog uses it without a null check, so logging works
		/// only during Execute.
		/// </summary>
		private LogForm logForm;
	}
}
