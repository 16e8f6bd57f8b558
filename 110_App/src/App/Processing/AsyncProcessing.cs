/*
 * Runs loaders one at a time on a background worker thread and lets the calling thread hand them
 * over and wait for them. The caller starts the thread with ReadLastSequence or StartWith, then
 * passes each IDocumentEvents through SetLoader; Run picks it up, raises ItemStarting, calls
 * Register with the session and raises ItemFinished. Two auto-reset events form the handshake:
 * tLockAccess is signalled by the worker whenever it is idle or has exited, and tLockFilter by the
 * caller once a loader is stored. A null loader ends the loop so Close can join the thread, while
 * Release suspends a busy run.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using log4net;
using AmaCore;
using App.Core2;
using App.Csv;
using App.Resources;
using Contracts;

namespace App.Processing
{
    /// <summary>
    /// Обеспечивает многопоточную обработку данных
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public sealed class ExportWorker : ComClientBase, IDisposable
    {
        /// <summary>
        /// Перечисляющий тип, определяющий состояние асинхронного обработчика
        /// </summary>
        private enum WorkerState : int
        {
            /// <summary>
            /// Обработчик готов для обработки маркера
            /// </summary>
            Ready = 0,
            /// <summary>
            /// Обработчик выполняет процедуру обработки маркера
            /// </summary>
            Busy = 1,
            /// <summary>
            /// Обработчик приостановлен
            /// </summary>
            Suspended = 2,
            /// <summary>
            /// Поток обработчика завершил работу
            /// </summary>
            Stopped = 3,
            /// <summary>
            /// Обработчик закрыт
            /// </summary>
            Closed = 4
        }

        /// <summary>
        /// Событие, возникающее перед обработкой маркера
        /// </summary>
        public event EventHandler ItemStarting;
        /// <summary>
        /// Событие, обозначающее завершение асинхронной обработки маркера
        /// </summary>
        public event EventHandler ItemFinished;
        private const string strErrorMessageClosed   = "Can't close: this is closed";
        private const string strErrorMessageUnstart   = "Can't close: this is unstarted";
        private const string strErrorMessageStateFail = "Can't set state {0}: state is {1}";
        /// <summary>
        /// The loader handed over by SetLoader and read by the worker thread; null tells Run to
        /// leave its loop.
        /// </summary>
        private volatile IDocumentEvents tFilter;
        /// <summary>
        /// Current WorkerState; read and written through State under tObjLock, except in Run, which
        /// tests and sets it inside its own lock.
        /// </summary>
        private volatile WorkerState tState;
        private ILog tLog;
        /// <summary>
        /// Guards tState and the suspend sequence in Release so that state changes from the caller
        /// and the worker do not interleave.
        /// </summary>
        private Object tObjLock;
        private System.Threading.AutoResetEvent tLockAccess;
        private System.Threading.AutoResetEvent tLockFilter;

        /// <summary>
        /// Инициализирует асинхронный обработчик
        /// </summary>
        public ExportWorker()
        {
            // Создаем объект синхронизации
            this.tObjLock = new Object();
            // Signalled by the worker each time it reaches Ready and once more when Run exits;
            // callers that only want to observe idleness set it again so that the next SetLoader
            // still finds it signalled.
            this.tLockAccess = new System.Threading.AutoResetEvent(false);
            // Signalled by SetLoader after tFilter is stored; the worker waits on it before each
            // run.
            this.tLockFilter = new System.Threading.AutoResetEvent(false);
            // Присваиваем текущему процессу имя по умолчанию
            WorkThread.Name = StringTable.GetString23412();
            // Пустой маркер обработки
            this.tFilter = null;
            // Устанавливаем тип состояния асинхронного обработчика
            this.tState = WorkerState.Closed;
            // Создаем объект для работы с журналом
            this.tLog = LogManager.GetLogger(typeof(ExportWorker));
        }

        /// <summary>
        /// Удаляет объект из памяти
        /// </summary>
        public void Dispose()
        {
            // && binds tighter than ||, so this reads IsBusy || (IsReady && !HasError): a busy
            // worker is always released, an idle one only when no error was recorded.
            if (this.IsBusy || this.IsReady && !this.HasError)
            {
                this.Release();
            }
            // The session is disposed after Release, because Run passes it to each loader's
            // Register.
            if (base.Session != null)
            {
                base.Session.Dispose();
            }
            // Очищаем ресурсы, зарезервированные процессом
            this.tLockAccess.Close();
            // The events are closed last, after Release has finished waiting on tLockAccess.
            this.tLockFilter.Close();
        }

        /// <summary>
        /// Запускает поток обработки и ожидает его готовности
        /// </summary>
        public void ReadLastSequence()
        {
            // Starting requires base.IsOpen; otherwise the same message is logged and thrown.
            if (!base.IsOpen)
            {
                this.tLog.Debug(StringTable.GetString23413());
                throw new System.ApplicationException(StringTable.GetString23413());
            }
            this.tLog.Debug(StringTable.GetString23414());
            // Запускаем текущий процесс
            ((ReportWorker)this).ReadLastSequence();
            this.tLog.Debug(StringTable.GetString23415());
            // Блокируем текущий поток до тех пор, пока дочерний поток не станет готов
            this.tLockAccess.WaitOne();
            // WaitOne consumed the worker's first Ready signal; setting it again leaves it
            // available for the first SetLoader, which waits on the same event.
            this.tLockAccess.Set();
            this.tLog.Debug(StringTable.GetString23416());
        }

        /// <summary>
        /// Запускает поток и передает ему маркер для обработки
        /// </summary>
        public void StartWith(IDocumentEvents loader)
        {
            // Starts the thread and hands over the loader in one call; SetLoader blocks until the
            // worker reports Ready.
            this.ReadLastSequence();
            this.SetLoader(loader);
        }

        /// <summary>
        /// Ожидает готовности потока обработки
        /// </summary>
        public void GetProcessedCount()
        {
            WorkerState asyncState = this.State;
            // Closed is the state before the thread has ever run, so there is nothing to wait for
            // and the call fails.
            if (asyncState == WorkerState.Closed)
            {
                this.tLog.Debug(StringTable.GetString23417());
                throw new System.ApplicationException(StringTable.GetString23418());
            }
            // Returns once the worker is idle or Run has exited, since both signal tLockAccess;
            // the Set below re-arms the event for SetLoader. Example: with a loader still
            // registering, this blocks until Run loops back to Ready.
            this.tLockAccess.WaitOne();
            this.tLockAccess.Set();
        }

        /// <summary>
        /// Завершает выполнение процесса
        /// </summary>
        public void Close()
        {
            this.tLog.Debug(StringTable.GetString23420());
            // Waits until the current loader, if any, has finished before the error check and the
            // null hand-over.
            this.GetProcessedCount();
            this.tLog.Debug(StringTable.GetString23421());
            // Если произошло исключение - пробрасываем его дальше
            if (base.IsServer)
            {
                // base.IsServer is the flag HasError exposes; the exception returned by
                // ReportWorker.GetProcessedCount is attached as inner exception so the caller sees
                // the worker's failure.
                this.tLog.Debug(StringTable.GetString23422() + ((ReportWorker)this).GetProcessedCount().Message, ((ReportWorker)this).GetProcessedCount());
                throw new System.ApplicationException(StringTable.GetString23422() + ((ReportWorker)this).GetProcessedCount().Message, ((ReportWorker)this).GetProcessedCount());
            }
            // A stopped worker has already left its loop and SetLoader would refuse the null
            // loader, so Close fails here.
            if (this.State == WorkerState.Stopped)
            {
                this.tLog.DebugFormat(StringTable.GetString23423(), StringTable.GetString23424());
                throw new System.ApplicationException(StringTable.GetString23424());
            }
            this.tLog.Debug(StringTable.GetString23425());
            this.tLog.Debug(StringTable.GetString23426());
            // Пустой маркер завершает цикл обработки
            this.SetLoader(null);
            this.tLog.Debug(StringTable.GetString23427());
            // The null loader handed over above makes Run break out; Join then waits for the
            // thread to end, leaving the state Stopped.
            WorkThread.Join();
            this.tLog.Debug(StringTable.GetString23428());
        }

        /// <summary>
        /// Останавливает процесс обработки
        /// </summary>
        public void Release()
        {
            // Checks run in order: never started, failed, already stopped; only Ready or Busy
            // workers get past them.
            if (this.IsClosed)
            {
                this.tLog.DebugFormat(StringTable.GetString23429(), StringTable.GetString23430());
                throw new System.ApplicationException(StringTable.GetString23430());
            }
            if (base.IsServer)
            {
                this.tLog.Debug(StringTable.GetString23431() + ((ReportWorker)this).GetProcessedCount().Message);
                throw new System.ApplicationException(StringTable.GetString23432(), ((ReportWorker)this).GetProcessedCount());
            }
            if (this.IsStopped)
            {
                this.tLog.DebugFormat(StringTable.GetString23433(), StringTable.GetString23424());
                throw new System.ApplicationException(StringTable.GetString23424());
            }
            // An idle worker needs no suspension; Close ends it through the null loader.
            if (this.State == WorkerState.Ready)
            {
                this.tLog.Debug(StringTable.GetString23434());
                this.Close();
                return;
            }
            this.tLog.Debug(StringTable.GetString23435());
            // The thread is frozen under tObjLock while the state becomes Suspended; Run's own
            // locked check keeps Suspended once it is set.
            lock (this.tObjLock)
            {
                WorkThread.Suspend();
                this.State = WorkerState.Suspended;
                if (this.tFilter != null)
                {
                    // IsSuspended is true at this point, so the running loader's Mode receives
                    // true.
                    this.tFilter.Mode = this.IsSuspended;
                }
                this.tLog.Debug(StringTable.GetString23436());
                WorkThread.Resume();
            }
            // After Register returns, Run breaks out at its next IsSuspended check and signals
            // tLockAccess on exit, so this wait ends when the thread has stopped.
            this.GetProcessedCount();
        }

        /// <summary>
        /// Передает маркер на обработку потоку
        /// </summary>
        public void SetLoader(IDocumentEvents loader)
        {
            this.tLog.Debug(StringTable.GetString23437());
            // A loader can only be handed to a thread that has started and has not yet stopped.
            if (this.IsClosed)
            {
                this.tLog.Debug(StringTable.GetString23438());
                throw new System.ApplicationException(StringTable.GetString23439());
            }
            if (this.IsStopped)
            {
                this.tLog.Debug(StringTable.GetString23440());
                throw new System.ApplicationException(StringTable.GetString23441());
            }
            this.tLog.Debug(StringTable.GetString23442());
            // Consumes the worker's idle signal without setting it again, so only one SetLoader
            // proceeds per Ready cycle; a second caller blocks until the worker finishes this
            // loader and signals again.
            this.tLockAccess.WaitOne();
            this.tLog.Debug(StringTable.GetString23443());
            // On a recorded error the signal is restored before throwing so other waiters are not
            // left blocked.
            if (base.IsServer)
            {
                this.tLog.Debug(StringTable.GetString23444() + ((ReportWorker)this).GetProcessedCount().Message);
                this.tLockAccess.Set();
                throw new System.ApplicationException(StringTable.GetString23445() + ((ReportWorker)this).GetProcessedCount().Message, ((ReportWorker)this).GetProcessedCount());
            }
            this.tLog.Debug(StringTable.GetString23446());
            this.tLog.Debug(StringTable.GetString23447());
            // tFilter is stored before tLockFilter is set, so the worker woken by that signal
            // reads this loader.
            this.tFilter = loader;
            this.tLog.Debug(StringTable.GetString23448());
            this.tLockFilter.Set();
        }

        /// <summary>
        /// Цикл обработки маркеров в дочернем потоке
        /// </summary>
        protected override void Run()
        {
            // Each pass publishes Ready, waits for a loader, runs it and loops; the loop ends on
            // suspension, on a null loader or on any exception other than ThreadAbortException.
            this.tLog.Debug(StringTable.GetString23449());
            while (true)
            {
                try
                {
                    // Suspension is checked twice, before and after signalling Ready, so a request
                    // made during the previous run or just after the signal ends the loop before
                    // it blocks on tLockFilter.
                    if (this.IsSuspended)
                    {
                        this.tLog.Debug(StringTable.GetString23450());
                        break;
                    }
                    lock (this.tObjLock)
                    {
                        // Tested and set inside one lock so a Suspended state written by Release
                        // is not replaced by Ready.
                        if (this.tState != WorkerState.Suspended)
                        {
                            this.tState = WorkerState.Ready;
                        }
                    }
                    // Wakes a caller waiting in ReadLastSequence, GetProcessedCount or SetLoader.
                    this.tLockAccess.Set();
                    this.tLog.Debug(StringTable.GetString23451());
                    this.tLog.Debug(StringTable.GetString23452());
                    if (this.IsSuspended)
                    {
                        this.tLog.Debug(StringTable.GetString23450());
                        break;
                    }
                    this.tLockFilter.WaitOne();
                    // Busy lasts until the loop comes back round; Release uses it to choose
                    // suspension over Close.
                    this.State = WorkerState.Busy;
                    this.tLog.Debug(StringTable.GetString23453());
                    if (this.tFilter == null)
                    {
                        this.tLog.Debug(StringTable.GetString23454());
                        break;
                    }
                    // ItemStarting and ItemFinished are raised on the worker thread, not on the
                    // thread that called SetLoader.
                    this.OnItemStarting();
                    this.tLog.Debug(StringTable.GetString23455() + this.tFilter.Mode);
                    // Locking the loader object makes other code that locks it wait until Register
                    // has finished with the session.
                    lock (this.tFilter)
                    {
                        this.tFilter.Register(base.Session);
                    }
                    this.OnItemFinished();
                    this.tLog.Debug(StringTable.GetString23456());
                }
                catch (System.Threading.ThreadAbortException ex)
                {
                    this.tLog.Debug(StringTable.GetString23457(), ex);
                }
                catch (System.Exception ex)
                {
                    // The failure is passed to base.Fail and ends the loop; Close, Release and
                    // SetLoader check base.IsServer before going on.
                    base.Fail(ex);
                    break;
                }
            }
            this.tLog.Debug(StringTable.GetString23458());
            // The final signal releases anyone waiting on tLockAccess, such as Release's or
            // Close's wait, and then the state becomes Stopped.
            this.tLockAccess.Set();
            this.State = WorkerState.Stopped;
        }

        /// <summary>
        /// Останавливает процесс, если это требуется
        /// </summary>
        /// <param name="bWrite">Признак необходимости остановки</param>
        public void CloseIf(bool bWrite)
        {
            // Only a true argument stops the worker and then reports progress at Level2.
            if (bWrite)
            {
                this.Release();
                Progress.Report(Priority.Level2);
            }
        }

        /// <summary>
        /// Запрашивает у пользователя подтверждение для указанной формы
        /// </summary>
        /// <param name="oControl">Родительская форма</param>
        public override void PrepareForm(System.Windows.Forms.Form oControl)
        {
            // A running worker is frozen while the modal question is shown and resumed afterwards;
            // the answer is kept in UseSecondary, and a yes stops processing through CloseIf.
            bool running = WorkThread != null && WorkThread.IsAlive;
            if (running)
                WorkThread.Suspend();
            UseSecondary = MessageDisplay.ConfirmYesNo(oControl, StringTable.PrepareFormQuestion());
            if (running)
                WorkThread.Resume();
            this.CloseIf(UseSecondary);
        }

        /// <summary>
        /// Состояние процесса
        /// </summary>
        private WorkerState State
        {
            get
            {
                // Both accessors take tObjLock so that reads and writes agree with Run's locked
                // check.
                lock (this.tObjLock)
                {
                    return this.tState;
                }
            }
            set
            {
                lock (this.tObjLock)
                {
                    this.tState = value;
                }
            }
        }

        /// <summary>
        /// Возвращает исключение, возникшее в процессе обработки
        /// </summary>
        /// <returns>Исключение ошибки</returns>
        public System.Exception IsEnterprise()
        {
            // Returns the exception that Close, Release and SetLoader attach as inner exception.
            return ((ReportWorker)this).GetProcessedCount();
        }

        public void IsServer()
        {
            base.GetProcessedCount();
        }

        /// <summary>
        /// Закрывает процесс, если он не выполняет обработку
        /// </summary>
        public void IsOpen()
        {
            // Only a Stopped or Closed worker is closed here; any other state is named in the
            // exception message.
            if (this.IsBusy || this.IsReady || this.IsSuspended)
            {
                throw new System.ApplicationException(StringTable.GetString23459() + this.State.ToString());
            }
            base.Close();
        }

        private void OnItemStarting()
        {
            if (this.ItemStarting != null)
            {
                this.ItemStarting(this, EventArgs.Empty);
            }
        }

        private void OnItemFinished()
        {
            if (this.ItemFinished != null)
            {
                this.ItemFinished(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// These flags read State under the lock; IsInitialized and HasError map to base.IsOpen and
        /// base.IsServer.
        /// </summary>
        public bool IsSuspended
        {
            get { return this.State == WorkerState.Suspended; }
        }

        public bool IsBusy
        {
            get { return this.State == WorkerState.Busy; }
        }

        public bool IsReady
        {
            get { return this.State == WorkerState.Ready; }
        }

        public bool IsThreadAlive
        {
            get { return WorkThread.IsAlive; }
        }

        public bool IsStopped
        {
            get { return this.State == WorkerState.Stopped; }
        }

        public bool IsClosed
        {
            get { return this.State == WorkerState.Closed; }
        }

        public bool IsInitialized
        {
            get { return base.IsOpen; }
        }

        public bool HasError
        {
            get { return base.IsServer; }
        }
    }
}

namespace Contracts
{
    /// <summary>
    /// Класс для создания исключений приложения
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ProcessingException : System.ApplicationException
    {
        /// <summary>
        /// Создает и инициализирует новый экземпляр класса ProcessingException
        /// </summary>
        public ProcessingException()
        {
        }

        /// <summary>
        /// Создает и инициализирует новый экземпляр класса ProcessingException
        /// </summary>
        /// <param name="errorText">Текст сообщения об ошибке</param>
        public ProcessingException(String errorText) : base(errorText)
        {
        }

        /// <summary>
        /// Создает и инициализирует новый экземпляр класса ProcessingException
        /// </summary>
        /// <param name="errorText">Текст сообщения об ошибке</param>
        /// <param name="e">Исключение, вызвавшее текущее</param>
        public ProcessingException(String errorText, System.Exception e) : base(errorText, e)
        {
        }

        /// <summary>
        /// Создает и инициализирует новый экземпляр класса ProcessingException
        /// </summary>
        /// <param name="srl_inf">Данные сериализации о выбрасываемом исключении</param>
        /// <param name="cntxt">Контекст потока сериализации</param>
        public ProcessingException(System.Runtime.Serialization.SerializationInfo srl_inf, System.Runtime.Serialization.StreamingContext cntxt) : base(srl_inf, cntxt)
        {
        }
    }

    /// <summary>
    /// Аргументы события добавления записи
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ItemEventArgs : System.EventArgs
    {
        /// <summary>
        /// The row carried by the event; OnItemAdded passes a clone, so this is not the instance
        /// held in the publisher's list.
        /// </summary>
        private IRowInfo tFilter;

        /// <summary>
        /// Создает и инициализирует новый экземпляр класса ItemEventArgs
        /// </summary>
        public ItemEventArgs(IRowInfo item)
        {
            this.tFilter = item;
        }

        /// <summary>
        /// Возвращает добавленную запись
        /// </summary>
        public IRowInfo GetItem()
        {
            return this.tFilter;
        }
    }
}
