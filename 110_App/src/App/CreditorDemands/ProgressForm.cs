/*
 * Shows the progress of a long-running IWorkTask with a bar, time estimates and a text log, and
 * lets the user pause, stop or close it. StartWorker runs the procedure on a worker thread, either
 * from Load or from BindTask depending on startOnBind. The procedure reports through OnProgress,
 * which writes the paused and cancelled flags back into the event arguments, then marshals to the
 * UI thread to update the bar, the log and the TimeEstimator. The paused, cancelled and detached
 * flags are shared between threads, and a mutex orders log writes against OnFormClosing's detach.
 * BindTask has to run before the worker starts, because RunTask calls the bound procedure.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using App.Builders;
using App.Core2;
using App.Grid;
using App.Resources;
using App.Schema;

namespace App.CreditorDemands
{
	public class ProgressForm : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.CheckBox showIterations;
		private System.Windows.Forms.TextBox remainingTime;
		private System.Windows.Forms.TextBox endTime;
		private System.Windows.Forms.TextBox startTime;
		private System.Windows.Forms.TextBox log;
		private System.Windows.Forms.Label remainingLabel;
		private System.Windows.Forms.Label endLabel;
		private System.Windows.Forms.Label startLabel;
		private System.Windows.Forms.Label progressLabel;
		private System.Windows.Forms.ProgressBar progressBar;
		/// <summary>
		/// Set by the pause button and copied into each progress event's Succeeded field, which is
		/// how the worker sees a pause request.
		/// </summary>
		private bool paused;
		/// <summary>
		/// Set by stop, close or form closing, and copied into each progress event's Completed
		/// field; it also lets writeEntry tolerate a disposed log box.
		/// </summary>
		private bool cancelled;
		/// <summary>
		/// Once true, OnProgress and writeEntry stop touching the controls; OnFormClosing sets it
		/// under the mutex.
		/// </summary>
		private bool detached;
		/// <summary>
		/// Decides whether InfoEvent progress entries are logged; kept in step with the
		/// showIterations check box.
		/// </summary>
		public bool LogEnabled;
		/// <summary>
		/// Progress handler registered on the procedure; created in the constructor or in BindTask
		/// depending on startOnBind, and removed again in OnFormClosing.
		/// </summary>
		private EntryHandler method;
		private System.Threading.Thread runner;
		private IWorkTask procedure;
		private TimeEstimator estimator;
		private System.Windows.Forms.Button saveLogButton;
		private System.Windows.Forms.Button stopButton;
		private System.Windows.Forms.Button pauseButton;
		private System.Windows.Forms.Button closeButton;
		/// <summary>
		/// Distance from the right edge to the stop button's designer position, taken before the
		/// constructor shifts the buttons; PositionButtons uses it to rebuild the three-button
		/// layout at the current width.
		/// </summary>
		private int rightMargin;
		private bool startOnBind;

		public event CompletedHandler Completed;
		public event AbortedHandler Aborted;

		/// <summary>
		/// Shows the close button and moves pause and stop left by the gap between close's position
		/// and width minus rightMargin; with width 502 and rightMargin 206, closeX is 296 and the
		/// shift is 100, so pause returns to 196 and stop to 296 beside close at 396.
		/// </summary>
		public void PositionButtons()
		{
			closeButton.Visible = true;
			int closeX = Size.Width - rightMargin;
			int shift = closeButton.Location.X - closeX;
			pauseButton.Location = new Point(pauseButton.Location.X - shift, pauseButton.Location.Y);
			stopButton.Location = new Point(closeX, stopButton.Location.Y);
		}
		
		public ProgressForm() : this(false)
		{}
		/// <summary>
		/// Serializes writeEntry against OnFormClosing setting detached, so a log write that is
		/// under way finishes before the controls are abandoned.
		/// </summary>
		System.Threading.Mutex mutex = new System.Threading.Mutex();
		/// <summary>
		/// Full log text kept apart from the text box; writeEntry copies it over the box on every
		/// hundredth entry or whenever show is true.
		/// </summary>
		System.Text.StringBuilder logBuilder = new System.Text.StringBuilder();
		/// <summary>
		/// Entries written so far; drives the every-100 resync in writeEntry.
		/// </summary>
		int counter;
		public ProgressForm(bool startOnBind)
		{
            this.startOnBind = startOnBind;

            InitializeComponentAuto();			
			
			DateTime now = DateTime.Now;
            startTime.Text = now.ToLongTimeString();
			// The estimator starts counting at construction, so any time before the worker starts
			// counts as elapsed time in the estimates.
			estimator = new TimeEstimator(now);
			// Without startOnBind the handler exists before BindTask is called, and Load later
			// starts the worker.
			if(!startOnBind)
			{
				method = new EntryHandler(OnProgress);
			}
			closeButton.Visible = false;
			
            // While close is hidden, pause and stop slide right by the stop-to-close gap (296 to
            // 396 gives 100) and take its place.
            this.rightMargin = Size.Width - stopButton.Location.X;
            int bw = closeButton.Location.X - stopButton.Location.X;
            pauseButton.Location = new Point(pauseButton.Location.X + bw, pauseButton.Location.Y);
            stopButton.Location = new Point(stopButton.Location.X + bw, stopButton.Location.Y);
		}

		/// <summary>
		/// One chained assignment gives the bar, the check box and the stop and pause buttons the
		/// same enabled state.
		/// </summary>
		public void SetRunningState(bool enabled)
		{
            progressBar.Enabled = showIterations.Enabled = stopButton.Enabled = pauseButton.Enabled = enabled;
		}
		
		public void SetCloseEnabled(bool enabled)
		{
			closeButton.Enabled = enabled;
		}
		/// <summary>
		/// Sets procedure to be processed.
		/// </summary>
		/// <param name="procedure">parent procedure</param>
		public void BindTask(IWorkTask procedure)
		{
			// Resets the flags so a rebound control starts unpaused, not cancelled and attached to
			// its controls.
			paused = cancelled = detached = false;
			pauseButton.Text = StringTable.CachedString879();
			pauseButton.Enabled = true;
			if(startOnBind)
			{
				method = new EntryHandler(OnProgress);
			}
			this.procedure = procedure;
			this.procedure.removeHandler(method);
			this.procedure.addHandler(method);
			// With startOnBind the worker starts here, and RunTask's first Invoke needs a window
			// handle, so the control must already be created.
			if(startOnBind)
			{
				StartWorker();
			}
		}

        /// <summary>
        /// Factory for a control that shows the close button from the start, with pause and stop
        /// moved back into their designer slots.
        /// </summary>
        public static ProgressForm CreateWithCloseButton()
        {
            ProgressForm pd = new ProgressForm();
            pd.PositionButtons();
            return pd;
        }

		/// <summary>
		/// Passes the done and remaining counts to the estimator and shows its projected finish
		/// time and remaining duration.
		/// </summary>
		private void updateTimes(long done, long remaining)
		{
			estimator.Recalculate(done, remaining);
			endTime.Text = estimator.EstimatedEnd.ToLongTimeString();
			remainingTime.Text = estimator.EstimatedRemaining.ToLongTimeString();
		}

		protected override void Dispose( bool disposing )
		{
            base.Dispose(disposing);
		}

		/// <summary>
		/// Builds a fixed 502 by 192 layout in which stop and close start disabled; the
		/// constructor's button shifting relies on the positions set here.
		/// </summary>
		private void InitializeComponentAuto()
		{
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.log = new System.Windows.Forms.TextBox();
			this.progressLabel = new System.Windows.Forms.Label();
			this.pauseButton = new System.Windows.Forms.Button();
			this.stopButton = new System.Windows.Forms.Button();
			this.startTime = new System.Windows.Forms.TextBox();
			this.startLabel = new System.Windows.Forms.Label();
			this.endLabel = new System.Windows.Forms.Label();
			this.endTime = new System.Windows.Forms.TextBox();
			this.remainingTime = new System.Windows.Forms.TextBox();
			this.remainingLabel = new System.Windows.Forms.Label();
			this.showIterations = new System.Windows.Forms.CheckBox();
			this.saveLogButton = new System.Windows.Forms.Button();
			this.closeButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// progressBar
			// 
			this.progressBar.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.progressBar.Location = new System.Drawing.Point(16, 42);
			this.progressBar.Name = StringTable.CachedString880();
			this.progressBar.Size = new System.Drawing.Size(432, 23);
			this.progressBar.TabIndex = 0;
			// 
			// log
			// 
			this.log.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.log.Location = new System.Drawing.Point(16, 77);
			this.log.Multiline = true;
			this.log.Name = StringTable.CachedString881();
			this.log.ReadOnly = true;
			this.log.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.log.Size = new System.Drawing.Size(472, 42);
			this.log.TabIndex = 1;
			this.log.Text = StringTable.BlankText();
			this.log.WordWrap = false;
			// 
			// progressLabel
			// 
			this.progressLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.progressLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.progressLabel.Location = new System.Drawing.Point(456, 46);
			this.progressLabel.Name = StringTable.CachedString882();
			this.progressLabel.Size = new System.Drawing.Size(32, 16);
			this.progressLabel.TabIndex = 4;
			this.progressLabel.Text = StringTable.CachedString883();
			this.progressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pauseButton
			// 
			this.pauseButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.pauseButton.Location = new System.Drawing.Point(196, 160);
			this.pauseButton.Name = StringTable.CachedString884();
			this.pauseButton.Size = new System.Drawing.Size(92, 23);
			this.pauseButton.TabIndex = 5;
			this.pauseButton.Text = StringTable.CachedString879();
			this.pauseButton.Click += new System.EventHandler(this.pauseButton_Click);
			// 
			// stopButton
			// 
			this.stopButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.stopButton.Enabled = false;
			this.stopButton.Location = new System.Drawing.Point(296, 160);
			this.stopButton.Name = StringTable.CachedString885();
			this.stopButton.Size = new System.Drawing.Size(92, 23);
			this.stopButton.TabIndex = 7;
			this.stopButton.Text = StringTable.CachedString886();
			this.stopButton.Click += new System.EventHandler(this.stopButton_Click);
			// 
			// startTime
			// 
			this.startTime.Location = new System.Drawing.Point(64, 12);
			this.startTime.Name = StringTable.CachedString887();
			this.startTime.ReadOnly = true;
			this.startTime.Size = new System.Drawing.Size(88, 20);
			this.startTime.TabIndex = 9;
			this.startTime.Text = StringTable.BlankText();
			// 
			// startLabel
			// 
			this.startLabel.Location = new System.Drawing.Point(16, 12);
			this.startLabel.Name = StringTable.CachedString888();
			this.startLabel.Size = new System.Drawing.Size(52, 20);
			this.startLabel.TabIndex = 16;
			this.startLabel.Text = StringTable.CachedString889();
			this.startLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// endLabel
			// 
			this.endLabel.Location = new System.Drawing.Point(163, 12);
			this.endLabel.Name = StringTable.CachedString890();
			this.endLabel.Size = new System.Drawing.Size(72, 20);
			this.endLabel.TabIndex = 17;
			this.endLabel.Text = StringTable.CachedString891();
			this.endLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// endTime
			// 
			this.endTime.Location = new System.Drawing.Point(228, 12);
			this.endTime.Name = StringTable.CachedString892();
			this.endTime.ReadOnly = true;
			this.endTime.Size = new System.Drawing.Size(88, 20);
			this.endTime.TabIndex = 18;
			this.endTime.Text = StringTable.BlankText();
			// 
			// remainingTime
			// 
			this.remainingTime.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.remainingTime.Location = new System.Drawing.Point(400, 12);
			this.remainingTime.Name = StringTable.CachedString893();
			this.remainingTime.ReadOnly = true;
			this.remainingTime.Size = new System.Drawing.Size(88, 20);
			this.remainingTime.TabIndex = 19;
			this.remainingTime.Text = StringTable.BlankText();
			// 
			// remainingLabel
			// 
			this.remainingLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.remainingLabel.Location = new System.Drawing.Point(341, 12);
			this.remainingLabel.Name = StringTable.CachedString894();
			this.remainingLabel.Size = new System.Drawing.Size(61, 20);
			this.remainingLabel.TabIndex = 20;
			this.remainingLabel.Text = StringTable.CachedString895();
			this.remainingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// showIterations
			// 
			this.showIterations.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.showIterations.Checked = true;
			this.showIterations.CheckState = System.Windows.Forms.CheckState.Checked;
			this.showIterations.Location = new System.Drawing.Point(16, 128);
			this.showIterations.Name = StringTable.CachedString896();
			this.showIterations.Size = new System.Drawing.Size(340, 24);
			this.showIterations.TabIndex = 21;
			this.showIterations.Text = StringTable.CachedString897();
			this.showIterations.CheckedChanged += new System.EventHandler(this.showIterations_CheckedChanged);
			// 
			// saveLogButton
			// 
			this.saveLogButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.saveLogButton.Location = new System.Drawing.Point(16, 160);
			this.saveLogButton.Name = StringTable.CachedString898();
			this.saveLogButton.Size = new System.Drawing.Size(120, 23);
			this.saveLogButton.TabIndex = 22;
			this.saveLogButton.Text = StringTable.CachedString899();
			this.saveLogButton.Click += new System.EventHandler(this.saveLog_Click);
			// 
			// closeButton
			// 
			this.closeButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.closeButton.Enabled = false;
			this.closeButton.Location = new System.Drawing.Point(396, 160);
			this.closeButton.Name = StringTable.CachedString793();
			this.closeButton.Size = new System.Drawing.Size(92, 23);
			this.closeButton.TabIndex = 23;
			this.closeButton.Text = StringTable.CloseButtonText();
			this.closeButton.Click += new System.EventHandler(this.closeButton_Click);
			// 
			// ProgressForm
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(502, 192);
			this.Controls.Add(this.closeButton);
			this.Controls.Add(this.saveLogButton);
			this.Controls.Add(this.showIterations);
			this.Controls.Add(this.remainingTime);
			this.Controls.Add(this.endTime);
			this.Controls.Add(this.startTime);
			this.Controls.Add(this.log);
			this.Controls.Add(this.remainingLabel);
			this.Controls.Add(this.endLabel);
			this.Controls.Add(this.startLabel);
			this.Controls.Add(this.stopButton);
			this.Controls.Add(this.pauseButton);
			this.Controls.Add(this.progressLabel);
			this.Controls.Add(this.progressBar);
			this.Name = StringTable.CachedString900();
			this.Size = new System.Drawing.Size(502, 192);
			this.Load += new System.EventHandler(this.ProgressForm_Load);
			this.ResumeLayout(false);
		}
		
		/// <summary>
		/// Called by the procedure for each progress event, usually on the worker thread. The flags
		/// go into Succeeded and Completed before marshalling, and Invoke blocks the worker until
		/// the UI thread has handled the event, so the arguments are updated by the time this
		/// returns.
		/// </summary>
		public void OnProgress(ResultArgs progressChangedEventArgs)
		{
			progressChangedEventArgs.Succeeded = paused;
			progressChangedEventArgs.Completed = cancelled;
			if(InvokeRequired)
			{
				Invoke(new EntryHandler(OnProgress), progressChangedEventArgs);
				return;
			}
			
			// Only ProgressTask events carry progress numbers; other events just get their flags
			// set, and after detachment nothing is drawn.
			ProgressTask localProcedure = progressChangedEventArgs as ProgressTask;
			if(localProcedure != null && !detached)
			{
				// The bar is only written when the value changes; ProgressBar rejects values
				// outside its Minimum to Maximum range, which is 0 to 100 by default.
				int progress = localProcedure.progress();
				if(progress != progressBar.Value)
				{
					progressBar.Value = progress;                    
					progressLabel.Text = string.Format(StringTable.CachedString901(), progress);
				}
				// Informational events are logged only while LogEnabled is set; start, stop and
				// other events are always logged, with a label picked by their type.
				if(localProcedure is InfoEvent)
				{
					if(LogEnabled)
					{
						printTime(localProcedure.startTime(), StringTable.CachedString902());
					}
				}
				else
				{
					string str = ( localProcedure is StartEvent ? StringTable.CachedString905() : ( localProcedure is StopEvent ? StringTable.CachedString904() : StringTable.CachedString903()));
					printTime(localProcedure.startTime(), str);
				}
				// The current item counts as done; with Current 9 and Total 50, the estimator gets
				// 10 done and 41 remaining.
				updateTimes(localProcedure.Current + 1L, localProcedure.Total - localProcedure.Current);
			}
		}
		
		/// <summary>
		/// Appends one line, made of timestamp, description, separator and ts, to both logBuilder
		/// and the text box. Callers hold the mutex, and nothing is written once detached.
		/// </summary>
		private void writeEntry(System.Windows.Forms.TextBox tb, string ts, string des, bool show)
		{
			if(!detached)
			{
				DateTime now = System.DateTime.Now;
				logBuilder.Append(now.ToString());
				logBuilder.Append(StringTable.CachedString906());
				logBuilder.Append(des);
				logBuilder.Append(StringTable.DescriptionSeparator());
				logBuilder.Append(ts);
				logBuilder.Append(StringTable.CachedString745());
				try
				{
	                tb.AppendText(now.ToString());
	                tb.AppendText(StringTable.CachedString906());
	                tb.AppendText(des);
	                tb.AppendText(StringTable.DescriptionSeparator());
					tb.AppendText(ts);
					tb.AppendText(StringTable.CachedString745());
					counter++;
					// The non-short-circuit | evaluates both sides; a multiple of 100 or an
					// explicit show replaces the box text with the full logBuilder contents.
					if(counter % 100 == 0 | show)
					{
					    tb.Text = logBuilder.ToString();					
					}
					tb.Refresh();
					tb.Select(tb.TextLength, 0);
					tb.ScrollToCaret();
				}
				catch(ObjectDisposedException ode)
				{
					// A disposed box is tolerated only when its object name matches the
					// string-table name and the task was cancelled, which happens when closing
					// while the worker still reports; any other case is rethrown.
					if(!(ode.ObjectName == StringTable.CachedString907() && cancelled))
						throw ode;
				}
			}
		}
		
		
		/// <summary>
		/// Every log write ends up in this overload, which takes the mutex so a write cannot
		/// interleave with OnFormClosing's detach.
		/// </summary>
		private void printTime(System.Windows.Forms.TextBox tb, string ts, string des, bool show)
		{
			if (mutex!=null)
			{
				mutex.WaitOne();
				writeEntry(tb, ts, des, show);
				mutex.ReleaseMutex();
			}
		}

		/// <summary>
		/// The shorter overloads fill in a blank description, show false, or the main log box.
		/// </summary>
		private void printTime(System.Windows.Forms.TextBox tb, string ts, bool show)
		{
			printTime(tb, ts, StringTable.BlankText(), show);
		}

		private void printTime(System.Windows.Forms.TextBox tb, string ts, string des)
		{
			printTime(tb, ts, des, false);
		}
		
		private void printTime(string ts, string des)
		{
			printTime(log, ts, des);
		}
		
		/// <summary>
		/// The println variants pass show true, so each of their lines refreshes the box from
		/// logBuilder.
		/// </summary>
		private void println(string ts)
		{
			printTime(log, ts, true);
		}
		
		private void println(string ts, string des)
		{
			printTime(log, ts, des, true);
		}

		/// <summary>
		/// Toggles pause and logs the percentage reached; stop is enabled only while paused, so
		/// stopping needs a pause first.
		/// </summary>
		private void pauseButton_Click(object sender, System.EventArgs e)
		{
			if(!paused)
			{
				println(string.Format(StringTable.CachedString908(), progressBar.Value));
				paused = true;
				pauseButton.Text = StringTable.CachedString909();
				stopButton.Enabled = true;
				return;
			}
			println(StringTable.CachedString910());
			paused = false;
			pauseButton.Text = StringTable.CachedString879();
			stopButton.Enabled = false;
		}

		/// <summary>
		/// Marks the task cancelled, disables every button and closes the form that hosts this
		/// control.
		/// </summary>
		private void closeButton_Click(object sender, System.EventArgs e)
		{
			println(string.Format(StringTable.CachedString911(), progressBar.Value));
			cancelled = true;
			pauseButton.Enabled = false;
			stopButton.Enabled = false;
			closeButton.Enabled = false;
			ParentForm.Close();
		}

		/// <summary>
		/// Enables close and then fires Completed; its callers here, stopButton_Click and
		/// showFinished, both run on the UI thread.
		/// </summary>
		private void raiseCompleted()
		{
			closeButton.Enabled = true;
			if(Completed != null)
			{
				Completed();
			}
		}

		/// <summary>
		/// Disables close and fires Aborted; RunTask calls this on the UI thread just before the
		/// procedure starts, so close stays off while it runs.
		/// </summary>
		private void raiseAborted()
		{
			closeButton.Enabled = false;
			if(Aborted != null)
			{
				Aborted();
			}
		}

		/// <summary>
		/// After a yes, cancelled reaches the worker on its next progress event and Completed fires
		/// at once; showFinished fires it again when the procedure returns.
		/// </summary>
		private void stopButton_Click(object sender, System.EventArgs e)
		{
			string question = string.Format(StringTable.CachedString912(), progressBar.Value);
			if(MessageDialogs.AskYesNo(this, question))
			{
				println(StringTable.CachedString913());
				cancelled = true;
				pauseButton.Enabled = false;
				stopButton.Enabled = false;
				raiseCompleted();
			}
		}
		
		/// <summary>
		/// Runs once the procedure returns, whether it finished or stopped on cancel: it marshals
		/// to the UI thread, disables pause and stop, raises Completed, logs, and forces the bar to
		/// 100.
		/// </summary>
		private void showFinished()
		{
			if(InvokeRequired)
			{
				ShowFinishedHandler handler = new ShowFinishedHandler(showFinished);
				Invoke(handler);
				return;
			}
			pauseButton.Enabled = false;
			stopButton.Enabled = false;
			raiseCompleted();
			println(StringTable.CachedString914(), StringTable.CachedString915());
			progressBar.Value = 100;
			progressLabel.Text = StringTable.CachedString916();
		}
		
		/// <summary>
		/// Worker-thread body: a synchronous Invoke disables close and logs the start on the UI
		/// thread, then the procedure runs off the UI thread, and showFinished follows when it
		/// returns.
		/// </summary>
		public void RunTask()
		{
			Invoke((MethodInvoker)delegate
			{
				raiseAborted();
				println(StringTable.CachedString917(), StringTable.CachedString918());
			});
			procedure.go();
			showFinished();
		}
		
		/// <summary>
		/// Each call starts a new foreground thread, which keeps the process alive until the
		/// procedure returns.
		/// </summary>
		public void StartWorker()
		{
			runner = new System.Threading.Thread(new System.Threading.ThreadStart(RunTask));
			runner.Start();
		}
		
		/// <summary>
		/// Setting Checked from LogEnabled fires CheckedChanged when it differs from the designer
		/// default of checked, which logs the change. Without startOnBind the worker starts here,
		/// so BindTask must already have run.
		/// </summary>
		private void ProgressForm_Load(object sender, System.EventArgs e)
		{
			showIterations.Checked = LogEnabled;
			if(!startOnBind) 
			{
				StartWorker();
			}
		}

		/// <summary>
		/// Public and not subscribed in this class, so the host must call it on closing. cancelled
		/// is set first, detached is set under the mutex after any current log write, then the
		/// handler leaves the procedure.
		/// </summary>
		public void OnFormClosing( object sender , System.ComponentModel.CancelEventArgs e)
		{
			if (mutex!=null)
			{
				cancelled = true;
				mutex.WaitOne();
				detached = true;
				mutex.ReleaseMutex();
				procedure.removeHandler(method);
			}
		}

		/// <summary>
		/// Keeps LogEnabled in step with the box and logs the new setting.
		/// </summary>
		private void showIterations_CheckedChanged(object sender, System.EventArgs e)
		{
			LogEnabled = showIterations.Checked;
			string detail;
			detail = LogEnabled ? StringTable.CachedString920() : StringTable.CachedString919();
			println(detail, StringTable.CachedString921());
		}

		/// <summary>
		/// Saves the text box contents, not logBuilder, under a time-stamped default name,
		/// overwriting any existing file and using Encoding.Default.
		/// </summary>
		private void saveLog_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog dialog = new SaveFileDialog();
			dialog.Filter = StringTable.CachedString922();
			dialog.FileName = string.Format(StringTable.CachedString923(), DateTime.Now.ToString( StringTable.CachedString924() ) );
			dialog.RestoreDirectory = true;
			if(dialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
			{
				using(System.IO.StreamWriter writer = new System.IO.StreamWriter( dialog.FileName , false , System.Text.Encoding.Default ))
				{
					writer.Write( log.Text );
				}
			}
		}

		/// <summary>
		/// Projects the finish by assuming the remaining work proceeds at the average rate seen
		/// since StartedAt.
		/// </summary>
		private class TimeEstimator
		{
			public DateTime StartedAt;
			public DateTime EstimatedEnd;
			public DateTime EstimatedRemaining;

			public TimeEstimator(DateTime startedAt)
			{
				StartedAt = startedAt;
			}

			public void Recalculate(long done, long remaining)
			{
				DateTime now = DateTime.Now;
				TimeSpan elapsed = now - StartedAt;
				// Worked example: 100 seconds elapsed with 20 done and 80 remaining gives 80 * 100
				// / 20 = 400 seconds still to go.
				double seconds = remaining * elapsed.TotalSeconds / done;
				// If the projection falls outside DateTime's range, AddSeconds throws and the
				// catch leaves the earlier estimates in place.
				try
				{
					EstimatedEnd = now.AddSeconds(seconds);
					// The remaining duration is stored as DateTime.MinValue plus the seconds so
					// ToLongTimeString can show it; 400 seconds shows as six minutes forty, and
					// durations of a day or more wrap around.
					EstimatedRemaining = DateTime.MinValue.AddSeconds(seconds);
				}
				catch(Exception)
				{
				}
			}
		}

		public delegate void CompletedHandler();
		private delegate void ShowFinishedHandler();
		public delegate void AbortedHandler();
	}
}
