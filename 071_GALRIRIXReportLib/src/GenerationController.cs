using System;
using System.Threading;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections;
using System.ComponentModel;
using log4net;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Delegate for progress reporting
	/// </summary>
	public delegate void GenerationEventHandler (object sender, GenerationEventArgs e);
	/// <summary>
	/// Generation controller class
	/// </summary>
	public class GenerationController: IGenerationController
	{
		/// <summary>
		/// Logging facility
		/// </summary>
		protected static ILog _log = LogManager.GetLogger("Generator");
		/// <summary>
		/// Reference to bound documnet
		/// </summary>
		protected IDocument _document = null;
		/// <summary>
		/// Generating engine instance
		/// </summary>
		protected IGenerationEngine _engine = null;
		/// <summary>
		/// Editing flag 
		/// </summary>
		protected bool _editing = false;
		/// <summary>
		/// Controller state enum
		/// </summary>
		protected enum State {READY = 0, GENERATING = 1, INTERRUPTED = 2}
		/// <summary>
		/// Current controller state
		/// </summary>
		protected volatile State _state = State.READY;
		/// <summary>
		/// Exception thrown inside generating thread, rethrow it in main thread
		/// </summary>
		protected volatile Exception _threadException = null;
		/// <summary>
		/// Progress indicator total steps
		/// </summary>
		protected int _genSteps = 0;
		/// <summary>
		/// Invisible document elements, special evaluation required
		/// </summary>
		protected ArrayList _invisibleElements;
		/// <summary>
		/// Visible document elements
		/// </summary>
		protected ArrayList _visibleElements;
		/// <summary>
		/// Flag of generation interruption
		/// </summary>
		protected bool _isinterrupted = false;
		/// <summary>
		/// The operation captures the SynchronizationContext of the constructing thread. Posts from
		/// the generating thread run there, so the controller must be built on the UI thread for
		/// the progress form to be updated.
		/// </summary>
		private readonly AsyncOperation _asyncOperation = AsyncOperationManager.CreateOperation(null);
		private readonly SendOrPostCallback _GenerationInitReporter;
		private readonly SendOrPostCallback _GenerationUpdateReporter;
		private readonly SendOrPostCallback _GenerationStepReporter;
		private readonly SendOrPostCallback _GenerationFinishReporter;
		/// <summary>
		/// Progress event handler
		/// </summary>
		public event GenerationEventHandler GenerationInit = delegate {};
		/// <summary>
		/// Progress event handler
		/// </summary>
		public event GenerationEventHandler GenerationUpdate = delegate {};
		/// <summary>
		/// Events start with empty delegates so the reporters raise them without a null check.
		/// </summary>
		public event EventHandler GenerationStep = delegate {};
		public event EventHandler GenerationFinish = delegate {};
		/// <summary>
		/// Builds the four reporter callbacks; every other constructor chains here first.
		/// </summary>
		public GenerationController(): base()
		{
			_GenerationInitReporter = new SendOrPostCallback(OnGenerationInitReporter);
			_GenerationUpdateReporter = new SendOrPostCallback(OnGenerationUpdateReporter);
			_GenerationStepReporter = new SendOrPostCallback(OnGenerationStepReporter);
			_GenerationFinishReporter = new SendOrPostCallback(OnGenerationFinishReporter);
		}
		protected string _dstFileName = string.Empty;
		protected bool _showdocument = true;
		private void OnGenerationInitReporter(object o)
		{
			GenerationInit(this, o as GenerationEventArgs);
		}
		private void OnGenerationUpdateReporter(object o)
		{
			GenerationUpdate(this, o as GenerationEventArgs);
		}
		private void OnGenerationStepReporter(object o)
		{
			GenerationStep(this, o as EventArgs);
		}
		private void OnGenerationFinishReporter(object o)
		{
			GenerationFinish(this, o as EventArgs);
		}
		/// <summary>
		/// Delagates to Init()
		/// </summary>
		public GenerationController(IDocument doc, bool editing, string dstFileName, bool showDocument): this()
		{
			_showdocument = showDocument;
			_dstFileName = dstFileName;
			_Init(doc, editing);
		}
		/// <summary>
		/// Delagates to Init()
		/// </summary>
		public GenerationController(IDocument doc, bool editing, string dstFileName): this()
		{
			_dstFileName = dstFileName;
			_Init(doc, editing);
		}
		/// <summary>
		/// Delagates to Init()
		/// </summary>
		public GenerationController(IDocument doc, bool editing): this()
		{
			_Init(doc, editing);
		}
		/// <summary>
		/// Initializes controller: gets engine from factory,
		/// initialzies controller references to documen nodes
		/// </summary>
		private void _Init(IDocument doc, bool editing)
		{
			_Reset();
			_document = doc;
			_editing = editing;
			_engine = EngineFactory.TheInstance.Produce(_document.Engine);
			_invisibleElements = new ArrayList();
			_visibleElements = new ArrayList();
			foreach (IElement elem in _document.GetElements())
			{
				// Invisible elements get a back reference to this controller.
				if (elem.Kind == ElementType.INVISIBLE)
				{
					_invisibleElements.Add(elem);
					((Element) elem)._controller = this;
				}
				else
				{
					_visibleElements.Add(elem);
				}
			}
			// In editing mode visible elements are evaluated here, without progress, and
			// generation then evaluates only the invisible ones.
			if (_editing)
			{
				_PrepareDocumentElements(false);
			}
		}
		/// <summary>
		/// Registers future invocation of DoStep() or UpdateProgress()
		/// </summary>
		public void RegisterProcess(int nsteps)
		{
			// Steps can be registered only before _Start; engines do it in Initialize.
			if (_state == State.READY)
			{
				_genSteps += nsteps;
			}
			else
			{
				throw new ApplicationException("Can't register process: generation already started");
			}
		}
		/// <summary>
		/// Updates progress by nsteps
		/// </summary>
		public void UpdateProcess(int nsteps)
		{
			// Grows the total during generation and posts the increment so the progress maximum
			// follows.
			if (_state == State.GENERATING)
			{
				_genSteps += nsteps;
				_asyncOperation.Post(_GenerationUpdateReporter, new GenerationEventArgs(nsteps));
			}
			else
			{
				throw new ApplicationException("Can't update process: generation not started");
			}
		}
		public bool IsInterrupted()
		{
			return _state == State.INTERRUPTED;
		}
		/// <summary>
		/// Do progress by 1
		/// </summary>
		public void DoStep()
		{
			// After an abort the state is INTERRUPTED and DoStep throws, so callers test
			// IsInterrupted first.
			if (_state == State.GENERATING)
			{
				Trace.WriteLine("GenerationController: step throw generation");
				_asyncOperation.Post(_GenerationStepReporter, EventArgs.Empty);
			}
			else
			{
				throw new ApplicationException("Can't do step: generation not started");
			}
		}
		/// <summary>
		/// Reset controller to initial state
		/// </summary>
		protected void _Reset()
		{
			_genSteps = 0;
			_state = State.READY;
			RegisterProcess(0);
		}
		/// <summary>
		/// Set state to 'generating' and report the total number of steps
		/// </summary>
		protected void _Start()
		{
			if (_state == State.READY)
			{
				Trace.WriteLine("GenerationController: start generation ...");
				_state = State.GENERATING;
				_asyncOperation.Post(_GenerationInitReporter, new GenerationEventArgs(_genSteps));
			}
			else
			{
				throw new ApplicationException("Can't start: generation already started");
			}
		}
		/// <summary>
		/// Reset controller to initial state
		/// </summary>
		protected void _Finish()
		{
			// An interrupted run must also finish, so the finally block in _Generate succeeds
			// after a cancel.
			if (_state == State.GENERATING || _state == State.INTERRUPTED)
			{
				Trace.WriteLine("GenerationController: finish generation");
				_Reset();
				_asyncOperation.Post(_GenerationFinishReporter, EventArgs.Empty);
			}
			else
			{
				throw new ApplicationException("Can't finish: generation not started");
			}
		}
		/// <summary>
		/// Aborts generation
		/// </summary>
		protected void _Abort()
		{
			// _isinterrupted survives the _Reset done by _Finish, so Generate can still report the
			// cancel.
			if (_state == State.GENERATING)
			{
				_state = State.INTERRUPTED;
				_isinterrupted = true;
			}
			else
			{
				throw new ApplicationException("Can't abort: generation not started");
			}
		}
		/// <summary>
		/// Evaluates visible document elements
		/// </summary>
		protected void _PrepareDocumentElements(bool showProgress)
		{
			_log.Debug("Eval visible document parameters ...");
			_EvalElements(_visibleElements, showProgress);			
		}
		/// <summary>
		/// Evaluates hidden document elements
		/// </summary>
		protected void _EvalHiddenElements(bool showProgress)
		{
			_log.Debug("Eval invisible document parameters ...");
			_EvalElements(_invisibleElements, showProgress);
		}
		/// <summary>
		/// Iterates elements list and calls Eval() 
		/// Calls DoStep() if showProgress parameter specified
		/// </summary>
		protected void _EvalElements(ICollection elems, bool showProgress)
		{
			foreach (IElement I in elems)
			{
				if (IsInterrupted()) return;
				if (showProgress) DoStep();
				I.Eval(_document.Context);
			}
		}
		/// <summary>
		/// Simply calls Generate(null)
		/// </summary>
		public bool Generate()
		{
			return Generate((Form) null);
		}
		/// <summary>
		/// Generates Document with progress indicattion using form as a parent for the new generation view.
		/// </summary>
		public bool Generate(Form parentForm)
		{
			InitializeGeneration();
			// The view subscribes to the controller events in its constructor, before the thread
			// starts posting.
			Form dlgProgress = new GenerationView(this);
			Thread generatingThread = StartProcess();
			if (!Config.TheInstance.SilenceMode)
			{
				DialogResult dlgResult = DialogResult.Cancel;
				if (parentForm != null) 
					dlgResult = dlgProgress.ShowDialog(parentForm);
				else
				{
					dlgProgress.StartPosition = FormStartPosition.CenterScreen;
					dlgResult = dlgProgress.ShowDialog();
				}
				// Cancel comes from the Cancel button or from closing the dialog; GenerationFinish
				// sets OK, so a completed run is never aborted here.
				if (dlgResult == DialogResult.Cancel && generatingThread.IsAlive) _Abort();
			}		
			// Join waits even after a cancel, until the thread reaches its next interruption
			// check.
			EndProcess(generatingThread);
			return _isinterrupted;			
		}
		/// <summary>
		/// Generates document using passed progress indicator control.
		/// </summary>
		public bool Generate(IProgressItemCtl ctlProgres)
		{
			InitializeGeneration();
			Thread generatingThread = StartProcess();
			if (!Config.TheInstance.SilenceMode)
			{
				// DoEvents pumps messages so posted progress reaches the control until it reports
				// a result.
				while (ctlProgres.Result==DialogResult.None)
					System.Windows.Forms.Application.DoEvents();
				if (ctlProgres.Result==DialogResult.Cancel && generatingThread.IsAlive) _Abort(); 
			}		
			EndProcess(generatingThread);
			return _isinterrupted;			
		}
		private void InitializeGeneration()
		{
			_Reset();
			_threadException = null;
			_isinterrupted = false;
			// Example with 3 invisible and 5 visible elements, not editing, and the WordDoc
			// engine: 3 + 5 + (8 + 1) = 17 steps.
			RegisterProcess(_invisibleElements.Count);
			if (!_editing)
			{
				RegisterProcess(_visibleElements.Count);
			}
			_engine.Initialize(_document, this);			
		}
		private Thread StartProcess()
		{
			Thread generatingThread = new Thread(new ThreadStart(_Generate));
			generatingThread.Start();
			return generatingThread;
		}
		private void EndProcess(Thread t)
		{
			t.Join();
			if (_threadException != null)
			{
				// The worker's exception is wrapped and rethrown on the calling thread; _Finish
				// has already reset the state.
				throw new ApplicationException("Exception in generating thread", _threadException);
			}
			_Reset();
		}
		/// <summary>
		/// Generating thread function
		/// </summary>
		protected void _Generate()
		{
			try
			{
				_Start();
				// Locking on the document serializes generations of the same document across
				// controllers.
				lock (_document)
				{
					_log.Debug("Eval elements...");
					if (IsInterrupted()) return;
					if (!_editing)
					{
						_PrepareDocumentElements(true);
					}
					if (IsInterrupted()) return;
					_EvalHiddenElements(true);
					_log.Debug("Calling engine...");
					if (IsInterrupted()) return;
					// An empty file name uses the parameterless overload, which always shows the
					// document and ignores _showdocument.
					if (_dstFileName != string.Empty) _engine.Generate(_dstFileName,_showdocument);
					else _engine.Generate();
					if (IsInterrupted()) return;
					DoStep();
				}
			}
			catch (Exception t)
			{
				// Stored rather than rethrown, because EndProcess rethrows it after Join.
				_threadException = t;
				Config.Log.Error("Error in generating thread", t);
			}
			finally
			{
				// Always posts GenerationFinish, which closes the progress dialog with OK.
				_Finish();
			}									
		}
	}
}
