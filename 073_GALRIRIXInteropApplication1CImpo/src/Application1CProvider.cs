/*
 * Base for import workers that run the abstract Import on their own thread and keep one 1C server
 * object between an open call and a close call. The constructor binds the thread to Import.
 * Derived classes call OpenApplication1C before any task and CloseApplication1C afterwards, and
 * read Server1C in between. The open flag guards both calls, so a second open or a close without
 * an open throws. The state properties read ProcArgs from the ThreadProc base.
 */
using System;

using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Interfaces;
using OBVEVO.Common.CS.Sys;
namespace GALRIRIX.Interop.Application1C.Import
{
    public abstract class Application1CProvider:ThreadProc
    {
        private	 log4net.ILog          _Log;            ///< логгирование

        /// <summary>
        /// Выполняет процесс
        /// </summary>
        protected abstract void Import();

        private Server1C        _Server1C;      ///< объект 1С
       
        /// <summary>
		/// файл с логом результата импортирования данных
		/// </summary>
		public string LogFileName { get { return _logfilename; } }
		/// <summary>
		/// Empty from the constructor, and nothing in this class sets it again.
		/// </summary>
		private string _logfilename;

        /// <summary>
        /// Set only after Initialize succeeds and cleared only after the server has been disposed.
        /// </summary>
        private bool            _IsOpen;        ///< открыто ли 1С

        private const string Open1cAppMsg = "1C уже открыто.";
        private const string ErrorOnInitMsg = "Не удалось инициализировать объект 1С.Предприятие";
        private const string Close1cAppMsg = "1C уже закрыто.";
		/// <summary>
		/// Конструктор
		/// </summary>
		protected Application1CProvider()
        {
            _Log = log4net.LogManager.GetLogger( typeof( Application1CProvider ) );
			
			// The thread is created unstarted. Because Import is abstract, the delegate runs the
			// derived override once the thread is started.
			CurrentThread = new System.Threading.Thread( new System.Threading.ThreadStart( Import ) );
			_logfilename = string.Empty;
        }

        /// <summary>
        /// Открывает 1С приложение
        /// </summary>
        protected virtual void OpenApplication1C()
        {
            try
            {
                // If construction fails, the original exception goes only to the log. The caller
                // gets an InitializeApp1CException with the generic message.
                _Server1C = new Server1C();
            }
            catch( Exception e )
            {
                _Log.Error( e.Message, e );
                throw new InitializeApp1CException( ErrorOnInitMsg );
            }

            _Log.Debug("Opening 1c application");
            if (_IsOpen)
            {
                _Log.Info("Can't do open 1c application: application 1C is opened.");
                throw new InitializeApp1CException(Open1cAppMsg);
            }

            // On a false result the new server is disposed and set to null before throwing, so
            // Server1C is null after a failed open.
            if (!_Server1C.Initialize(false, false))
            {
                _Log.Info("Error on init.");
                _Server1C.Dispose();
                _Server1C = null;
                throw new InitializeApp1CException(ErrorOnInitMsg);
            }

            _Log.Debug("1c application is opened");
            _IsOpen = true;
        }

        /// <summary>
        /// Закрывает 1С приложение
        /// </summary>
        protected virtual void CloseApplication1C()
        {
            // Closing a provider that is not open throws.
            if (!_IsOpen)
            {
                throw new ApplicationException(Close1cAppMsg);
            }
            if (_Server1C == null)
            {
                return;
            }
            // Disposal runs on a separate thread. Join blocks the caller until it ends, so the
            // flag is cleared only after the server is released.
            System.Threading.Thread thread = new System.Threading.Thread(DisposeServer);
            thread.Start();
            thread.Join();
            _IsOpen = false;
        }

        /// <summary>
        /// Удаляет внутренний объект
        /// </summary>
        protected void DisposeServer()
        {
            // Expects a non-null server, which CloseApplication1C checks before starting this.
            _Server1C.Dispose();
            _Server1C = null;
        }

		/// <summary>
		/// Возвращает 1С предприятие
		/// </summary>
		protected IServer1C Server1C { get { return _Server1C; } }

        /// <summary>
        /// true если закончен процесс (если нет ошибок)
        /// </summary>
		protected bool IsEndProcess { get { return ProcArgs.State == State.EndProcess; } }

        /// <summary>
        /// true если закончен процесс (с ошибками)
        /// </summary>
		protected bool HasErrorProcess { get { return ProcArgs.State == State.ErrorProcess; } }

        /// <summary>
        /// true если 1С открыто
        /// </summary>
		protected bool	IsOpen { get { return _IsOpen; } }
    }
}
