/*
 * Runs report generation on a worker thread and reports progress through four events. The
 * constructor splits the document's child nodes into top-level items, which get this generator as
 * Tracker, and child items, and it may write the child items at once. ShowFor or WaitForResult
 * reserve progress steps while Idle, attach the writer, start RunWork and wait. RunWork moves to
 * Running, writes child and top items, lets the writer open or detach, and OnFinished then resets
 * to Idle and raises Closed. A cancel request sets state to Completed, which the loops poll
 * through Validate.
 */
namespace App.Import
{
	using System;
	using System.Collections;
	using App.Appointments;
	using App.Elements;
	using App.Resources;

	public class ReportGenerator:IEventSource
	{
		protected IComNode document;
		protected IDocumentLoader reportWriter;
		protected bool includeChildren;
		/// <summary>
		/// Volatile because RequestCancel runs on the calling thread while the worker reads the
		/// state through Validate; Completed here means a stop was requested.
		/// </summary>
		protected volatile GenerationState state = GenerationState.Idle;
		/// <summary>
		/// Set by the worker on failure and read after Join, where JoinThread rethrows it wrapped.
		/// </summary>
		protected volatile Exception error = null;
		/// <summary>
		/// Steps reserved so far; OnStarted sends this total with Validated, so the progress bar
		/// gets its maximum.
		/// </summary>
		protected int progressValue = 0;
		public ArrayList topLevelItems;
		public ArrayList childItems;
		protected string outputName = string.Empty;
		protected bool saveAfterWrite = true;
		protected bool succeeded = false;

		private event ChangeHandler Validated;
		private event ChangeHandler Changed;
		private event EventHandler Loaded;
		private event EventHandler Closed;

		public void AddValidated(ChangeHandler handler)
		{
			Validated += handler;
		}

		public void RemoveValidated(ChangeHandler handler)
		{
			Validated -= handler;
		}

		public void AddChanged(ChangeHandler handler)
		{
			Changed += handler;
		}

		public void RemoveChanged(ChangeHandler handler)
		{
			Changed -= handler;
		}

		public void AddLoaded(EventHandler handler)
		{
			Loaded += handler;
		}

		public void RemoveLoaded(EventHandler handler)
		{
			Loaded -= handler;
		}

		public void AddClosed(EventHandler handler)
		{
			Closed += handler;
		}

		public void RemoveClosed(EventHandler handler)
		{
			Closed -= handler;
		}

		protected static log4net.ILog log = log4net.LogManager.GetLogger(StringTable.dIa());

		protected enum GenerationState
		{
			Idle = 0,
			Running = 1,
			Completed = 2
		};

		public ReportGenerator(IComNode document, bool includeChildren, string outputName, bool saveAfterWrite):this(document, includeChildren, outputName)
		{
			this.saveAfterWrite = saveAfterWrite;
		}

		public ReportGenerator(IComNode document, bool includeChildren, string outputName)
		{
			this.outputName = outputName;
			this.Initialize(document, includeChildren);
		}

		public ReportGenerator(IComNode document, bool includeChildren):this(document, includeChildren, string.Empty)
		{}

		private void Initialize(IComNode document, bool includeChildren)
		{
			this.ResetState();
			this.document = document;
			this.includeChildren = includeChildren;

			// A writer is resolved only when B() differs from the StringTable value compared here.
			if (document.B() != StringTable.Cag())
				reportWriter = ReportWriterFactory.Instance.Resolve(this.document.B());

			topLevelItems = new ArrayList();
			childItems = new ArrayList();

			foreach (IHierarchyNode node in this.document.GetChildren())
			{
				// Nodes in mode V.A become top-level items and report back to this generator via
				// Tracker; all others are child items.
				if (node.GetMode() == App.Appointments.V.A)
				{
					topLevelItems.Add(node);
					((ContainerElement)node).Tracker = this;
				}
				else
					childItems.Add(node);
			}

			// With includeChildren set, the child items are written here, before any run and
			// without progress notifications, so Prepare and RunWork skip them.
			if (includeChildren)
				this.ProcessChildItems(false);
		}

		/// <summary>
		/// Reserves steps before a run; it throws while Running or Completed, so writers must
		/// reserve their steps in Attach.
		/// </summary>
		public void SelectIndex(int count)
		{
			if (state == GenerationState.Idle)
			{
				this.progressValue += count;
			}
			else
				throw new ApplicationException(StringTable.dhT());
		}

		/// <summary>
		/// Grows the total during a run and raises Changed, so the bar's maximum grows with it.
		/// </summary>
		public void ScrollTo(int count)
		{
			if (state == GenerationState.Running)
			{
				this.progressValue += count;

				if (Changed != null)
					Changed(this, new ProgressEventArgs(count));
			}
			else
				throw new ApplicationException(StringTable.dht());
		}

		public bool Validate()
		{
			return state == GenerationState.Completed;
		}

		/// <summary>
		/// Counts one finished step by raising Loaded; it throws outside Running.
		/// </summary>
		public void Close()
		{
			if (state == GenerationState.Running)
			{
				System.Diagnostics.Trace.WriteLine(StringTable.dhU());
				if (Loaded != null)
					Loaded(this, EventArgs.Empty);
			}
			else
				throw new ApplicationException(StringTable.dhu());
		}

		protected void ResetState()
		{
			this.progressValue = 0;
			this.state = GenerationState.Idle;
			// Adds zero, which is valid only because state was just set to Idle.
			this.SelectIndex(0);
		}

		protected void OnStarted()
		{
			if (state == GenerationState.Idle)
			{
				System.Diagnostics.Trace.WriteLine(StringTable.dhV());
				this.state = GenerationState.Running;

				if (Validated != null)
					Validated(this, new ProgressEventArgs(progressValue));
			}
			else
				throw new ApplicationException(StringTable.dhv());
		}

		protected void OnFinished()
		{
			// Completed is accepted too, so a cancelled run still resets and raises Closed, which
			// ends the progress dialog.
			if (state == GenerationState.Running || state == GenerationState.Completed)
			{
				System.Diagnostics.Trace.WriteLine(StringTable.dhW());
				this.ResetState();

				if (Closed != null)
					Closed(this, EventArgs.Empty);
			}
			else
				throw new ApplicationException(StringTable.dhw());
		}

		protected void RequestCancel()
		{
			if (state == GenerationState.Running)
			{
				state = GenerationState.Completed;
				succeeded = true;
			}
			else
				throw new ApplicationException(StringTable.dhX());
		}

		protected void ProcessChildItems(bool notify)
		{
			log.Debug(StringTable.dhx());
			this.ProcessItems(childItems, notify);
		}

		protected void ProcessTopItems(bool notify)
		{
			log.Debug(StringTable.dhY());
			this.ProcessItems(topLevelItems, notify);
		}

		protected void ProcessItems(ICollection items, bool notify)
		{
			foreach (IHierarchyNode item in items)
			{
				if (this.Validate())
					return;

				if (notify)
					this.Close();

				item.Write(this.document.Sheet(), notify);
			}
		}

		public bool Confirm()
		{
			return this.ShowFor(null);
		}

		public bool ShowFor(System.Windows.Forms.Form owner)
		{
			this.Prepare();
			// The form subscribes in its constructor, so it must exist before the worker starts
			// and raises Validated.
			System.Windows.Forms.Form progressForm = new ProgressForm(this);
			System.Threading.Thread worker = this.StartThread();

			if (! AppSettings2.Instance.SilenceMode)
			{
				System.Windows.Forms.DialogResult result = System.Windows.Forms.DialogResult.Cancel;

				if (owner != null)
					result = progressForm.ShowDialog(owner);
				else
				{
					progressForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
					result = progressForm.ShowDialog();
				}

				// Cancel, from the button or from closing the dialog, is sent only while the
				// worker is alive and Running, because RequestCancel throws unless Running.
				if (result == System.Windows.Forms.DialogResult.Cancel)
				{
					if (worker.IsAlive && state == GenerationState.Running)
						this.RequestCancel();
				}
			}

			this.JoinThread(worker);
			return succeeded;
		}

		public bool WaitForResult(IResultProvider provider)
		{
			this.Prepare();
			System.Threading.Thread worker = this.StartThread();
			
			if (! AppSettings2.Instance.SilenceMode)
			{
				// DoEvents keeps the UI responsive while the provider still answers None.
				while (provider.GetResult() == System.Windows.Forms.DialogResult.None)
					System.Windows.Forms.Application.DoEvents();

				if (provider.GetResult() == System.Windows.Forms.DialogResult.Cancel)
				{
					if (worker.IsAlive && state == GenerationState.Running)
						this.RequestCancel();
				}
			}

			this.JoinThread(worker);
			return succeeded;
		}

		private void Prepare()
		{
			this.ResetState();
			this.error=null;
			this.succeeded=false;

			// Example: 3 top items, 2 child items not yet written and an ExcelReportWriter over a
			// document of 5 children give 3 + 2 + (5 + 1) = 11 steps.
			this.SelectIndex(topLevelItems.Count);
			
			if (! includeChildren)
				this.SelectIndex(childItems.Count);

			reportWriter.Attach(document, this);
		}

		private System.Threading.Thread StartThread()
		{
			System.Threading.Thread worker = new System.Threading.Thread(new System.Threading.ThreadStart(this.RunWork));
			worker.Start();

			return worker;
		}

		private void JoinThread(System.Threading.Thread worker)
		{
			worker.Join();

			if (error != null)
				throw new ApplicationException(StringTable.dhy(), error);

			this.ResetState();
		}

		public void Finish(bool notify = false)
		{
			if (! includeChildren)
				this.ProcessChildItems(notify);
			
			this.ProcessTopItems(notify);
		}

		protected void RunWork()
		{
			try
			{
				this.OnStarted();

				// The lock keeps two generators from writing the same document at the same time.
				lock(document)
				{
					log.Debug(StringTable.dhZ());

					if (this.Validate())
						return;

					if (! includeChildren)
						this.ProcessChildItems(true);

					if (this.Validate())
						return;

					this.ProcessTopItems(true);

					log.Debug(StringTable.dhz());
					if(this.Validate())
						return;

					// An empty outputName goes through Detach, which calls Open with an empty name
					// and show set to true.
					if(outputName!=string.Empty)
						reportWriter.Open(outputName, saveAfterWrite);
					else
						reportWriter.Detach();

					if (this.Validate())
						return;

					this.Close();                    
				}
				return;
			}
			catch (Exception ex)
			{
				// The error is kept so that JoinThread rethrows it on the calling thread; finally
				// still runs OnFinished.
				error = ex;
				AppSettings2.Logger.Error(StringTable.dIA(), ex);
				return;
			}
			finally
			{
				this.OnFinished();
			}
		}
	}
}
