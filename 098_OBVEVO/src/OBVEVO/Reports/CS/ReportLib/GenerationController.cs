/*
 * Runs one document generation: it evaluates the document's elements, drives the engine chosen by
 * the document's Engine key on a worker thread, and reports progress through events. State goes
 * from READY to GENERATING on start, to INTERRUPTED on cancel, and back to READY on finish; each
 * progress method checks the state and throws if called out of order. Generate sets up the step
 * count, starts the thread, waits for the user or the worker, then joins and rethrows any worker
 * exception wrapped in ApplicationException. The return value tells whether the run was cancelled.
 */
using System;
using log4net;
using System.Threading;
using System.Windows.Forms;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class GenerationController : IGenerationController
	{
		protected static log4net.ILog _log = log4net.LogManager.GetLogger("Generator");
		
		public event GenerationEventHandler GenerationInit;
		public event GenerationEventHandler GenerationUpdate;
        public event EventHandler GenerationStep;
        public event EventHandler GenerationFinish;
		
        protected string _dstFileName = string.Empty;
		protected bool _showdocument = true;

        /// <summary>
        /// An empty dstFileName makes _Generate call the engine's parameterless Generate;
        /// showDocument is true unless this overload sets it.
        /// </summary>
        public GenerationController(IDocument doc, bool editing, string dstFileName, bool showDocument)
		{
			_showdocument = showDocument;
			_dstFileName = dstFileName;
			_Init(doc, editing);
		}

        public GenerationController(IDocument doc, bool editing, string dstFileName)
		{
			_dstFileName = dstFileName;
			_Init(doc, editing);
		}

		public GenerationController(IDocument doc, bool editing)
		{
			_Init(doc, editing);
		}

		protected IDocument _document;
		protected IGenerationEngine _engine;
		protected bool _editing;

		protected enum State {READY, GENERATING, INTERRUPTED}

		protected volatile State _state;
		protected volatile Exception _threadException;

		protected int _genSteps;
		/// <summary>
		/// Elements are split once at construction; later changes to the document's element list
		/// are not picked up.
		/// </summary>
		public System.Collections.ArrayList _invisibleElements, _visibleElements;
		protected bool _isinterrupted;

		/// <summary>
		/// Invisible elements get this controller assigned through a cast to Element, so every
		/// invisible element must be of that class. With editing true, visible elements are
		/// evaluated here without progress steps.
		/// </summary>
		private void _Init(IDocument doc, bool editing)
		{
			_Reset();
			_document = doc;
			_editing = editing;

			// Engine not used for DOCX
			if (doc.Engine != EngineFactory.DOCX)
			{
			    // For the DOCX key no engine is produced and _engine stays null.
			    _engine = EngineFactory.TheInstance.Produce(_document.Engine);
			}

			_invisibleElements = new System.Collections.ArrayList();
			_visibleElements = new System.Collections.ArrayList();

			// split into visible and invisible elements
			foreach (IElement e in _document.GetElements())
			{
				if (e.Kind == ElementKind.INVISIBLE)
				{
					_invisibleElements.Add(e);
					((Element)e)._controller = this;
				}
				else
				{
					_visibleElements.Add(e);
				}
			}

			if (_editing)
			{
				_PrepareDocumentElements(false);
			}
		}

		/// <summary>
		/// Steps can only be added before the run starts; during a run UpdateProcess must be used
		/// so the view's maximum grows with them.
		/// </summary>
		public void RegisterProcess(int nsteps)
		{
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
		/// Adds steps mid-run and raises GenerationUpdate, which the progress view adds to its bar
		/// maximum.
		/// </summary>
		public void UpdateProcess(int nsteps)
		{
			if (_state == State.GENERATING)
			{
				_genSteps += nsteps;
				if (GenerationUpdate != null)
				{
					GenerationUpdate(this, new GenerationEventArgs(nsteps));
				}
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
		/// Each call is one unit of progress; the view advances its bar by one per GenerationStep.
		/// </summary>
		public void DoStep()
		{
			if (_state == State.GENERATING)
			{
				System.Diagnostics.Trace.WriteLine("GenerationController: step throw generation");
				if (GenerationStep != null)
				{
					GenerationStep(this, System.EventArgs.Empty);
				}
			}
			else
			{
				throw new ApplicationException("Can't do step: generation not started");
			}
		}

		/// <summary>
		/// RegisterProcess(0) adds nothing; it only passes because the state has just been set to
		/// READY.
		/// </summary>
		protected void _Reset()
		{
			_genSteps = 0;
			_state = State.READY;
			RegisterProcess(0);
		}

		protected void _Start()
		{
			if(_state == State.READY)
			{
                System.Diagnostics.Trace.WriteLine("GenerationController: start generation ...");

				_state = State.GENERATING;
				if(GenerationInit != null)
				{
					GenerationInit(this, new GenerationEventArgs(_genSteps));
				}
			}
			else
			{
				throw new ApplicationException("Can't start: generation already started");
			}

		}

		/// <summary>
		/// INTERRUPTED is also accepted so a cancelled run can finish. The state is reset before
		/// GenerationFinish is raised, so handlers already see READY.
		/// </summary>
		protected void _Finish()
		{
			if(_state == State.GENERATING || _state == State.INTERRUPTED)
			{
                System.Diagnostics.Trace.WriteLine("GenerationController: finish generation");

                _Reset();
				if(GenerationFinish != null)
				{
					GenerationFinish(this, System.EventArgs.Empty);
				}
			}
			else
			{
				throw new ApplicationException("Can't finish: generation not started");
			}
		}

		/// <summary>
		/// _isinterrupted is set as well as the state because _Finish and EndProcess reset the
		/// state to READY, while Generate must still return true.
		/// </summary>
		protected void _Abort()
		{
			if(_state == State.GENERATING)
			{
				_state = State.INTERRUPTED;
				_isinterrupted= true;
			}
			else
			{
				throw new ApplicationException("Can't abort: generation not started");
			}
		}

		protected void _PrepareDocumentElements(bool showProgress)
		{
			_log.Debug("Eval visible document parameters ...");
			_EvalElements(_visibleElements, showProgress);
		}


		protected void _EvalHiddenElements(bool showProgress)
		{
			_log.Debug("Eval invisible document parameters ...");
			_EvalElements(_invisibleElements, showProgress);
		}

        /// <summary>
        /// Evaluation stops at the first element that finds the run interrupted. With progress on,
        /// one step is counted before each element's Eval.
        /// </summary>
        protected void _EvalElements(System.Collections.ICollection elems, bool showProgress)
		{
			foreach (IElement e in elems)
			{
				if (this.IsInterrupted())  return;
				if (showProgress) this.DoStep();
				e.Eval(_document.Context, showProgress);
			}
		}


        #region Generation MAIN

		public bool Generate()
		{
			return Generate((System.Windows.Forms.Form)null);
		}

        public bool Generate(System.Windows.Forms.Form parentForm)
        {
            // The total step count must be known before the thread starts, because _Start sends it
            // to the view in GenerationInit.
            InitializeGeneration();

            // The view is created before the thread starts so that its handlers are subscribed
            // before GenerationInit fires.
            GenerationView aView = new GenerationView(this);

            Thread aThread = StartProcess();

            // In silence mode no dialog is shown and the call just waits for the worker in
            // EndProcess.
            if (!Config.TheInstance.SilenceMode)
            {
                DialogResult r = DialogResult.Cancel;
                if (parentForm != null)
                {
                    r = aView.ShowDialog(parentForm);
                }
                else
                {
                    aView.StartPosition = FormStartPosition.CenterScreen;
                    r = aView.ShowDialog();
                }

                // The dialog closes with OK when generation finishes. Cancel while the worker is
                // still alive marks the run interrupted; the worker checks this between steps.
                if (r == DialogResult.Cancel && aThread.IsAlive)
                {
                    _Abort();
                }
            }

            EndProcess(aThread);
            return _isinterrupted;
        }

        public bool Generate(IProgressItemCtl ctlProgres)
        {
            InitializeGeneration();

            Thread aThread = StartProcess();

            if (!Config.TheInstance.SilenceMode)
            {
                // Messages are pumped with DoEvents until the caller's control leaves
                // DialogResult.None, which keeps the UI responsive while the worker runs.
                while (ctlProgres.Result == DialogResult.None)
                {
                    Application.DoEvents();
                }

                if (ctlProgres.Result == DialogResult.Cancel && aThread.IsAlive)
                {
                    _Abort();
                }
            }

            EndProcess(aThread);

            return _isinterrupted;
        }

        /// <summary>
        /// Step count = invisible elements + visible elements when not editing + what the engine's
        /// Initialize registers. E.g. 8 elements, 3 invisible, not editing, Word DOC engine: 3 + 5
        /// + 9 = 17.
        /// </summary>
        private void InitializeGeneration()
        {
            _Reset();
            _threadException = null;
            _isinterrupted = false;
            RegisterProcess(_invisibleElements.Count);

            if (!_editing)
            {
                RegisterProcess(_visibleElements.Count);
            }

            _engine.Initialize(_document, this);
        }

        private Thread StartProcess()
        {
            Thread aThread = new Thread(new ThreadStart(this._Generate));
            aThread.Start();
            return aThread;
        }

        /// <summary>
        /// Joining first ensures the worker has finished and stored any exception before it is
        /// checked.
        /// </summary>
        private void EndProcess(Thread t)
        {
            t.Join();

            if (_threadException != null)
            {
                throw new ApplicationException("Exception in generating thread", _threadException);
            }

            _Reset();
        }


        /// <summary>
        /// Evaluates parameters outside a generation run. With showProgress true, DoStep throws
        /// unless the state is GENERATING.
        /// </summary>
        public void PrepareDocParams(bool showProgress = false)
		{
			if (!_editing)
			{
				_PrepareDocumentElements(showProgress);
			}
			_EvalHiddenElements(showProgress);
		}

        /// <summary>
        /// Генерация документа
        /// </summary>
        /// <remarks>
        /// Процедура, выполняющаяся в потоке
        /// </remarks>
        protected void _Generate()
		{
			// Worker-thread body. _Start moves the state to GENERATING and raises GenerationInit
			// before any evaluation.
			try
			{
				_Start();
                // Holding the document lock during evaluation and engine output serializes this
                // run with other code that locks the same document.
                lock (_document)
                {
                    _log.Debug("Eval elements...");
                    // Interruption is checked between phases, so a cancel takes effect at the next
                    // phase boundary or within the evaluation loops.
                    if (this.IsInterrupted()) return;
                    if (!_editing)
                    {
                        _PrepareDocumentElements(true);
                    }
                    if (this.IsInterrupted()) return;
                    _EvalHiddenElements(true);
                    _log.Debug("Calling engine...");
                    if (this.IsInterrupted()) return;

                    if (_dstFileName != string.Empty)
                    {
                        _engine.Generate(_dstFileName, _showdocument);
                    }
                    else
                    {
                        _engine.Generate();
                    }

                    if (IsInterrupted())  return;
                    // The final step after the engine returns completes the progress count.
                    DoStep();
                }
			}
			catch (Exception e)
			{
				// The exception is kept for EndProcess, which rethrows it on the calling thread
				// after Join.
				_threadException = e;
				Config.Log.Error("Error in generating thread", e);
			}
			finally
			{
				// _Finish runs on every exit path, including early returns and errors, so the
				// state is reset and GenerationFinish closes the dialog.
				_Finish();
			}
		}


        #endregion
    }
}
