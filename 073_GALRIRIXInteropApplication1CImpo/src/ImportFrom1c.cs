using System;
using System.Threading;
using System.Windows.Forms;

using OBVEVO.Common.CS.Sys;

namespace GALRIRIX.Interop.Application1C.Import
{
	/// <summary>
	/// Получение данных из 1С
	/// </summary>
	public sealed class ImportFrom1c : Application1CProvider, IDisposable
	{
		/// <summary>
		/// Volatile so the worker thread sees the task and state written by the caller thread.
		/// </summary>
		private volatile ITaskImport1C _task;				///<задача получения данных
		private volatile ImportState _importstate;		///<состояние этого класса
		/// <summary>
		/// Состояние метода Импортировать;
		/// </summary>
		private enum ImportState : int 
		{
			READY = 0,			///<метод готов получить задачу
			IMPORT = 1,			///<метод выполняет задачу
			INTERRUPTED = 2,	///<метод прерывает работу
			STOPPED = 3,		///<метод закончил работу
			UNSTARTED = 4		///<метод не был запущен
		}
		private log4net.ILog					log;
		private Object							syncobject;
		/// <summary>
		/// ready is set by the worker each time it can accept a task. Waiters that only observe it
		/// call Set again after WaitOne, because an auto-reset event is consumed by the wait.
		/// </summary>
		private	System.Threading.AutoResetEvent	ready;
		/// <summary>
		/// go is set once per handed-over task by SetImportTask, and the worker waits on it.
		/// </summary>
		private System.Threading.AutoResetEvent	go;

		#region Изменчивые данные (вычисляемые поля)
		/// <summary>
		/// состояние импорта
		/// </summary>
		private ImportState _state { 
			// State reads and writes go through syncobject so every check sees a whole transition.
			get { lock( syncobject ) { return _importstate; } } 
			set { lock( syncobject ) { _importstate = value; } } 
		}
		#endregion

		/// <summary>
		/// Принудительное прерывание импорта
		/// </summary>
		public bool IsInterrupted		{ get { return _state == ImportState.INTERRUPTED; } }
		/// <summary>
		/// Идет импорт
		/// </summary>
		public bool IsImport			{ get { return _state == ImportState.IMPORT; } }
		/// <summary>
		/// Процесс готов получить задачу
		/// </summary>
		public bool IsReady				{ get { return _state == ImportState.READY; } }
		/// <summary>
		/// Процесс еще жив
		/// </summary>
		public bool IsAlive				{ get { return CurrentThread.IsAlive; } }
		/// <summary>
		/// Процесс закончил работу
		/// </summary>
		public bool IsStopped			{ get { return _state == ImportState.STOPPED; } }
		/// <summary>
		/// Процесс не был запущен
		/// </summary>
		public bool IsUnStarted			{ get { return _state == ImportState.UNSTARTED; } }
		/// <summary>
		/// 1с открыто
		/// </summary>
		public bool IsOpened			{ get { return IsOpen; } }
		/// <summary>
		/// Последний импорт завершился ошибкой
		/// </summary>
		public bool HasError			{ get { return HasErrorProcess; } }
		public event EventHandler BeginImport;
		public event EventHandler EndImport;
		/// <summary>
		/// Конструктор
		/// </summary>
		public ImportFrom1c()
		{
			syncobject  = new System.Object();
			ready		= new System.Threading.AutoResetEvent( false );
			go			= new System.Threading.AutoResetEvent( false );
			CurrentThread.Name = "ImportFrom1c.Interop1cApp" ;
			_task		= null;
			// Starts UNSTARTED. The worker moves the state to READY, IMPORT and STOPPED; only
			// Close moves it to INTERRUPTED.
			_importstate = ImportState.UNSTARTED;
			log			= log4net.LogManager.GetLogger( typeof( ImportFrom1c ) );
		}

		private const string MsgErrThisClosed	 = "Can't close: this is closed";
		private	const string MsgErrThisUnStarted = "Can't close: this is unstarted";
		/// <summary>
		/// освоюодить ресурсы
		/// </summary>
		public void Dispose()
		{
			//такая логика связана с тем, 
			//что необходимо ужаление 
			//обекта из любого состояния кроме ошибочного
			//к ошибочному состоянию внешний вызывающий процесс
			//должен перейти сам проверять ошибку HasError
			//и только при ее отсутствии вызывать метод Dispose/
			if( IsImport || ( IsReady && !HasError ) )
			{
				// Close runs only from running states. If the last import ended with an error,
				// Close would throw, so the caller must check HasError first.
				Close();
			}
			// The server is disposed here even if CloseApplication1C was never called.
			if( Server1C != null )
			{ 
				((IDisposable)Server1C).Dispose(); 
			}
			// The events are closed last, after Close has stopped the worker.
			ready.Close();
			go.Close();
		}
		private const string errmsg = "Can't set state {0}: state is {1}";
		/// <summary>
		/// запуск процесса импорта
		/// </summary>
		public void StartImport() 
		{ 
			///проверяем был ли запущен метод
			///живучести покоя
			if( !IsOpen )
			{
				// 1C must be open because the worker passes Server1C to every task.
				log.Debug( "Can't do start import: application 1C not started" );
				throw new ApplicationException( "Can't do start import: application 1C not started" );
			}
			log.Debug( "Import start: start thread." ); 
			Start();
			// Blocks until the worker first reports READY, then restores the signal so
			// SetImportTask can consume it.
			log.Debug( "Import start: waiting ready." );
			///вызывает ожидание запуска процесса
			ready.WaitOne();
			///сигнализирует о готовности процесса
			ready.Set();
			log.Debug( "Import start: thread ready." );
		}
		/// <summary>
		/// запуск процесса импорта и передача ему задачи
		/// </summary>
		public void StartImport(ITaskImport1C task)
		{
			StartImport();
			SetImportTask(task);
		}
		/// <summary>
		/// ожидание готовности процесса к получению работу
		/// </summary>
		public void WaitReady()
		{
			///проверяем был ли запущен метод
			///живучести покоя
			ImportState state = _state;
			// Waiting in UNSTARTED or STOPPED would block forever, since no worker is left to set
			// ready.
			switch( state )
			{
				case ImportState.UNSTARTED :
					log.Debug( "Can't wait ready: state is UnStarted" );
					throw new ApplicationException( "Can'twait ready: state is UnStarted" );
				case ImportState.STOPPED :
					log.Debug( "Can't wait ready: state is stoped" );
					throw new ApplicationException( "Can't wait ready: state is stoped");
				default : break;
			}
			///ждем готовности процесса
			ready.WaitOne();
			///сигнализируем о что готовы
			ready.Set();
			///продолжить дальше
		}
		/// <summary>
		/// ожидание готовности процесса к получению работу
		/// и закрытие процесса
		/// </summary>
		public void WaitReadyAndClose()
		{
			log.Debug( "Import wait ready and close: waiting ready" );
			WaitReady();
			log.Debug( "Import wait ready and close: thread ready" );
			///проверяем была ли ошибка
			if( HasErrorProcess )
			{
				log.Debug("Can't wait ready and close: last import has error. " + ThreadException.Message, ThreadException);
				throw new ApplicationException("Can't wait ready and close: last import has error. " + ThreadException.Message, ThreadException);
			}
			///проверяем был ли запущен метод
			///живучести покоя
			if (_state == ImportState.STOPPED)
			{
				log.DebugFormat("Can't wait ready and close:{0}", MsgErrThisClosed);
				throw new ApplicationException(MsgErrThisClosed);
			}
			log.Debug( "Import wait ready and close: ready and close." );
			log.Debug( "Import wait ready and close: send next task is null." );
			///пеерсылаем нуль-задачау - как задачу завершения работы - срабвтывывант
			///задача выполнена и есть null задача -> выход выполнения
			SetImportTask( null );
			log.Debug( "Import wait ready and close: waiting join thread" );
			CurrentThread.Join();
			log.Debug( "Import wait ready and close: join thread" );
		}
		/// <summary>
		/// закрытие процесса
		/// закрыте процесса подразумевает экстренное его завершение
		/// если выполнение не было прервано, то прерывает выполнение и закрывает 
		/// если было закрыто или выполнялось прерывание или была ошибка - выдает исключения
		/// </summary>
		public void Close()
		{
			///проверяем был ли запущен метод
			///живучести покоя
			if( IsUnStarted )
			{
				log.DebugFormat("Can't import  close:{0}", MsgErrThisUnStarted);
				throw new ApplicationException(MsgErrThisUnStarted);
			}
			///проверяем была ли ошибка
			if( HasErrorProcess )
			{
				log.Debug( "Can't import close: last import has error. " + ThreadException.Message );
				throw new ApplicationException( "Can't closed: last import has error.", ThreadException );
			}
			///проверяем был ли закрыт процесс
			if( IsStopped )
			{
				log.DebugFormat("Can't import  close:{0}.", MsgErrThisClosed);
				throw new ApplicationException(MsgErrThisClosed);
			}
			// From READY, shutdown is cooperative through the null task. Otherwise the state and the
			// task's Interrupt flag are set and go wakes the worker, which checks the state under
			// syncobject before each transition.
			switch( _state )
			{
				///закрытие процесса из состояния ожидания
				case ImportState.READY:
					log.Debug("Import close: state is ready, send next task null.");
					///ждем готовности процесса и закрываем его
					WaitReadyAndClose();
					break;
				default:
					log.Debug("Import close: state is Import, set state INTERRUPTED");
					_state = ImportState.INTERRUPTED;
					///если есть задача она будет прервана
					if( _task != null )
						_task.Interrupt = IsInterrupted;
					log.Debug("Import close: waiting closed");
					go.Set();
					///ждем готовности процесса и закрываем его
					WaitReady();
					break;
			}
		}
		/// <summary>
		/// сигнализирует об наличии новой задачи
		/// </summary>
		public void SetImportTask( ITaskImport1C task )
		{
			log.Debug("Import set task: has task");
			///проверяем был ли запущен метод
			///живучести покоя
			if( IsUnStarted )
			{
				log.Debug("Can't import set task: state is UnStarted");
				throw new ApplicationException( "Can't set task: state is UnStarted" );
			}
			if( IsStopped )
			{
				log.Debug( "Can't import set task: state is stoped" );
				throw new ApplicationException( "Can't set task: state is stoped"  );
			}
			///ждем готовности процесса
			log.Debug("Import set task: waiting ready");
			// Consumes the ready signal without setting it again, so exactly one task is handed
			// over per READY cycle.
			ready.WaitOne();
			///проверяем были ли не завершены задачи с ошибкой
			log.Debug("Import set task: check on has last import error");
			// The error check comes after the wait because a failed worker also sets ready when it
			// exits.
			if( HasErrorProcess )
			{
				log.Debug( "Can't import set task: last import has error. " + ThreadException.Message );
				ready.Set();
				throw new ApplicationException( "Can't set task: last import has error. " + ThreadException.Message, ThreadException);
			}
			log.Debug("Import set task: ready.");
			///если процесс готов передаем ее
			log.Debug("Import set task: set task.");
			_task = task;
			///сигнализируем - есть работа
			log.Debug("Import set task: Go");
			go.Set();
		}

		/// <summary>
		/// вызывает процесс импортирования объекта
		/// </summary>
		protected override void Import()
		{
			log.Debug( "Import: begin import" );
			while( true )
			{
				try
				{
					lock( syncobject )
					{
						if( _importstate == ImportState.INTERRUPTED )
						{
							log.Debug( "Import: thread interrupted" );
							break;
						}
						// READY is stored before ready.Set so a woken caller already sees READY.
						_importstate = ImportState.READY;
					}
					ready.Set();
					log.Debug( "Import: ready importing." );
					log.Debug( "Import: waiting Go." );
					//ждем задание!
					if( IsInterrupted )
					{
						log.Debug( "Import: thread interrupted" );
						break;
					}
					go.WaitOne();
					lock( syncobject )
					{
						if( _importstate == ImportState.INTERRUPTED )
						{
							log.Debug( "Import: thread interrupted" );
							break;
						}
						_importstate = ImportState.IMPORT;
					}
					log.Debug( "Import: Go" );
					//какое то остановочка - нет работы или задачи не переданы - выходим!
					if( _task == null )
					{
						log.Debug( "Import: task is null, close." );
						break;
					}
					OnBeginImport();
					log.Debug( "Import: exec task " + _task.NameTask );
					///выпалняем задачу
					lock( _task )
					{
						_task.Import( Server1C );
					}
					OnEndImport();
					log.Debug( "Import: end import" );
				}
				catch( System.Threading.ThreadAbortException ta )
				{
					log.Debug("Send Abort", ta);
				}
				catch ( Exception e )
				{
					// Any other failure is recorded by ErrorThread and ends the loop. HasError
					// then reports it, and Close, SetImportTask and WaitReadyAndClose refuse to
					// proceed.
					ErrorThread(e);
					break;
				}
			}
			log.Debug( "metod Import send ready and close." );
			// This final signal releases callers blocked in WaitReady or SetImportTask. The state
			// becomes STOPPED only afterwards.
			ready.Set();
			_state = ImportState.STOPPED;
		}

		/// <summary>
		/// Отмена работы процесса LoadData()
		/// </summary>
		/// <param name="ThreadCanceled">подтверждена ли отмена</param>
		public void Cancel( bool ThreadCanceled )
		{
			if(ThreadCanceled)
			{
				// Acts only when the cancel was confirmed. CancelProcess is recorded after Close has
				// returned.
				Close();
				ProcArgs.State = State.CancelProcess;
			}
		}
		public override void Cancel( Form form )
		{
			// The worker is paused while the dialog is open, so no further items are imported
			// during the confirmation.
			bool running = CurrentThread != null && CurrentThread.IsAlive;
			if (running)
				CurrentThread.Suspend();
			ThreadCanceled = OBVEVO.Common.Alert.YesNo(form, "Вы действительно хотите прервать процесс?");
			if (running)
				CurrentThread.Resume();
			Cancel(ThreadCanceled);
		}

		/// <summary>
		/// Отловленное и перехваченное сообщение 
		/// вызвавшие прерывание последнего импорта
		/// </summary>
		/// <returns></returns>
		public Exception LastImportError()
		{
			return ThreadException;
		}
		/// <summary>
		/// открывает 1С
		/// </summary>
		public void Open1C()
		{
			OpenApplication1C();
		}
		/// <summary>
		/// закрывает 1С
		/// </summary>
		public void Close1C()
		{
			// 1C may be closed only when the worker is UNSTARTED or STOPPED, because the worker
			// uses Server1C.
			if( IsImport || IsReady || IsInterrupted )
			{
				throw new ApplicationException( "Can't close 1c application: thread is " + _state.ToString() );
			}
			CloseApplication1C();
		}

		private void OnBeginImport()
		{ 
			// Handlers run on the worker thread.
			if (BeginImport != null)
				BeginImport(this, EventArgs.Empty);
		}

		private void OnEndImport()
		{ 
			if (EndImport != null)
				EndImport(this, EventArgs.Empty);
		}
	}
}
