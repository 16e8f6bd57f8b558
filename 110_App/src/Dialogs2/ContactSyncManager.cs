/*
 * Tracks whether the contact server can be reached and runs contact searches against it. Start
 * raises the current state, registers a web error handler and starts a timer whose CheckConnection
 * asks ContactService for a client every 30 seconds; once a check succeeds the timer is stopped. A
 * web error from any call marks the link as down and restarts the timer, so polling resumes until
 * the next success. FetchContacts only queries while connected and sets isFetching so that timer
 * checks skip meanwhile. Suspension stops the timer and mutes the connection events, and Dispose
 * stops the timer and unregisters the error handler.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Microsoft.VisualBasic;
using System.Runtime.InteropServices;
using log4net;
using Api;
using App.Resources;
using Contacts;

namespace Dialogs2
{
    /// <summary>
    /// Проверка доступности сервера и получение контактов
    /// </summary>
    [ComVisible(true)]
    public class ContactSyncManager : IDisposable
    {

        /// <summary>
        /// Web errors from OnWebError are written to this log at debug level.
        /// </summary>
        private ILog log;
        /// <summary>
        /// Вызывается при начале получения данных
        /// </summary>
        private ProgressChangedEventHandler progressChanged;
        /// <summary>
        /// Происходит, если связь с сервером отсутствует
        /// </summary>
        private EventHandler disconnected;

        /// <summary>
        /// Raised by RaiseConnectionState when the link is up and checks are not suspended;
        /// AddCompleted and RemoveCompleted manage it.
        /// </summary>
        private EventHandler connected;
        /// <summary>
        /// Максимальное количество получаемых контактов
        /// </summary>
        private int maxResults;
        /// <summary>
        /// Истина, пока идет получение данных; проверка по таймеру в это время не выполняется
        /// </summary>
        private bool isFetching;
        /// <summary>
        /// Признак наличия связи с сервером
        /// </summary>
        private bool isConnected;
        /// <summary>
        /// Таймер срабатывает раз в указанный интервал времени
        /// </summary>
        private System.Threading.Timer timer;
        /// <summary>
        /// Поток, в котором выполняется проверка по таймеру
        /// </summary>
        private System.Threading.Thread timerThread;
        /// <summary>
        /// В случае, если Истина, проверки связи с сервером приостановлены
        /// </summary>
        private bool isSuspended;
        /// <summary>
        /// Интервал проверки сервера в миллисекундах
        /// </summary>
        private const int CheckInterval = 30000;

        /// <summary>
        /// No timer exists until Start is called; MaxResults defaults to 25 and the link starts out
        /// as down.
        /// </summary>
        public ContactSyncManager()
            : base()
        {
            log = LogManager.GetLogger(typeof(ContactSyncManager));
            this.MaxResults(25);
            this.isFetching = false;
            this.isConnected = false;
        }

        public void AddProgress(ProgressChangedEventHandler handler)
        {
            // The delegate is swapped without a lock: if another thread changed the field between
            // the read and CompareExchange, the loop retries with the newer value. The five
            // methods below use the same pattern.
            ProgressChangedEventHandler current = this.progressChanged;
            ProgressChangedEventHandler previous;
            do
            {
                previous = current;
                ProgressChangedEventHandler combined = (ProgressChangedEventHandler)Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.progressChanged, combined, previous);
            }
            while (current != previous);
        }

        public void RemoveProgress(ProgressChangedEventHandler handler)
        {
            ProgressChangedEventHandler current = this.progressChanged;
            ProgressChangedEventHandler previous;
            do
            {
                previous = current;
                ProgressChangedEventHandler combined = (ProgressChangedEventHandler)Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.progressChanged, combined, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Despite the method name, handlers added here go to the disconnected event.
        /// </summary>
        public void AddUpdated(EventHandler handler)
        {
            EventHandler current = this.disconnected;
            EventHandler previous;
            do
            {
                previous = current;
                EventHandler combined = (EventHandler)Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.disconnected, combined, previous);
            }
            while (current != previous);
        }

        public void RemoveUpdated(EventHandler handler)
        {
            EventHandler current = this.disconnected;
            EventHandler previous;
            do
            {
                previous = current;
                EventHandler combined = (EventHandler)Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.disconnected, combined, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Handlers added here go to the connected event.
        /// </summary>
        public void AddCompleted(EventHandler handler)
        {
            EventHandler current = this.connected;
            EventHandler previous;
            do
            {
                previous = current;
                EventHandler combined = (EventHandler)Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.connected, combined, previous);
            }
            while (current != previous);
        }

        public void RemoveCompleted(EventHandler handler)
        {
            EventHandler current = this.connected;
            EventHandler previous;
            do
            {
                previous = current;
                EventHandler combined = (EventHandler)Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.connected, combined, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Максимальное количество получаемых контактов
        /// </summary>
        public int MaxResults() { return this.maxResults; }

        public void MaxResults(int value) { this.maxResults = value; }

        public bool IsConnected() { return this.isConnected; }

        public void IsConnected(bool value) { this.isConnected = value; }

        public void Start()
        {
            // Right after construction the link is down, so unless the state was changed or checks
            // are suspended, disconnected handlers fire first.
            this.RaiseConnectionState();

            ContactService.GetInstance().AddErrorHandler(new WebClientBase.WebErrorHandler(this.OnWebError));
            // A due time of 0 runs the first check at once on a thread pool thread, then every
            // CheckInterval milliseconds.
            this.timer = new System.Threading.Timer((object state) => { CheckConnection(); }, null, 0, CheckInterval);
        }
        /// <summary>
        /// Поиск контактов по строке запроса. При отсутствии связи с сервером возвращается пустой список
        /// </summary>
        public IList<OBVEVO.Analytics.Serialization.ContactLite> FetchContacts(string text, ContactQuery query)
        {
            var result = new List<OBVEVO.Analytics.Serialization.ContactLite>();
            // Список совпавших контактов

            if (!string.IsNullOrEmpty(text))
            {
                // При наличии связи с сервером
                int count = 0; // Кол-во контактов (больше не ищем при большом кол-ве)
                // While disconnected the service is not called and the empty list is returned.
                if (this.IsConnected())
                {
                    // The flag is set before progress handlers run, so a timer tick that arrives
                    // during the search skips its check.
                    this.isFetching = true;
                    // Идет получение данных, проверка по периоду прекращена - занято
                    this.RaiseProgress();

                    try
                    {
                        foreach (var contact in ContactService.GetInstance().SearchContacts(text, query))
                        {
                            // A contact is added before the limit is tested, so with MaxResults 25
                            // the loop stops only after the 26th contact, when count has reached
                            // 25.
                            result.Add(contact); if (count == this.MaxResults()) break;
                            count = checked(count + 1);
                        }
                    }
                    finally
                    {
                        // The flag is reset even if the search throws; state is raised only on
                        // normal completion.
                        this.isFetching = false;
                    }
                    // Свободно
                    this.RaiseConnectionState();
                }
            }

            // An empty or null search text also yields an empty list.
            return result;
        }

        /// <summary>
        /// Обработка ошибки обращения к серверу
        /// </summary>
        private void OnWebError(WebClientBase sender, ErrorEventArgs2 e)
        {
            // The link is marked down even while suspended; only the event and the timer restart
            // are skipped.
            this.IsConnected(false);
            if (this.IsSuspended() == false)
            {
                // The restart on the next line sends the first retry after CheckInterval, not at
                // once; errors raised inside CheckConnection leave the timer as the check sets it.
                this.RaiseConnectionState();

                // Перезапускаем таймер, если ошибка возникла не в потоке проверки
                if (System.Threading.Thread.CurrentThread.Equals(timerThread) == false) this.ChangeTimer(CheckInterval, CheckInterval);
            }

            // The error is logged in every case, suspended or not.
            log.Debug(e.Error().ToString());
        }

        public bool IsSuspended() { return this.isSuspended; }

        /// <summary>
        /// Clearing the flag does not restart the timer; polling resumes only after the next web
        /// error. Before Start the timer is null and only the flag changes.
        /// </summary>
        public void IsSuspended(bool value)
        {
            // При приостановке проверок останавливаем таймер
            if (value && Information.IsNothing(this.timer) == false)
                this.ChangeTimer(-1, -1);
            this.isSuspended = value;
        }

        /// <summary>
        /// An ObjectDisposedException is swallowed, so timer changes after Dispose do nothing.
        /// </summary>
        private void ChangeTimer(int dueTime, int period)
        {
            try
            {
                // Passing -1 for both values stops the timer until it is changed again.
                this.timer.Change(dueTime, period);
            }
            catch (ObjectDisposedException)
            {
            }
        }
        /// <summary>
        /// Вызов события, сообщающего о наличии или отсутствии связи с сервером
        /// </summary>
        private void RaiseConnectionState()
        {
            if (this.IsConnected())
            {
                // While suspended neither event fires.
                if (this.IsSuspended() == false && this.connected is not null)
                    this.connected(this, null);
            }
            else if (this.IsSuspended() == false && this.disconnected is not null)
            {
                this.disconnected(this, null);
            }
        }

        /// <summary>
        /// Вызов события, сообщающего о начале получения данных
        /// </summary>
        private void RaiseProgress()
        {
            // Handlers receive null for both the sender and the event arguments.
            if (this.progressChanged is not null)
                this.progressChanged(null, null);
        }

        /// <summary>
        /// Освобождение ресурсов
        /// </summary>
        public void Dispose()
        {
            // The timer is null if Start was never called.
            if (this.timer is not null)
            {
                this.timer.Change(-1, -1);
                timer.Dispose();
            }

            // The handler is removed by passing a new delegate for the same method on this
            // instance.
            ContactService.GetInstance().RemoveErrorHandler(new WebClientBase.WebErrorHandler(this.OnWebError));
            this.IsConnected(false);
        }

        /// <summary>
        /// Проверка связи с сервером по таймеру
        /// </summary>
        private void CheckConnection()
        {
            // The timer thread is recorded so that OnWebError can tell whether an error came from
            // this check.
            this.timerThread = System.Threading.Thread.CurrentThread;
            // While a search is running the tick does nothing and the timer keeps its schedule.
            if (!this.isFetching)
            {
                this.IsConnected(ContactService.GetInstance().GetClient());
                this.RaiseConnectionState();
                // A successful check stops polling; it resumes only when OnWebError restarts the
                // timer.
                if (this.IsConnected())
                    this.ChangeTimer(-1, -1);
            }
        }

        /// <summary>
        /// Column names used by the grid viewers, read once from StringTable when the class is
        /// first used.
        /// </summary>
        public class ColumnKeys
        {
            public static string StatusColumn = StringTable.dKG();

            public static string StatusColumnAlt = StringTable.dKg();

            public static string LabelColumn = StringTable.dKH();

            public static string LabelColumnAlt = StringTable.dKh();

            public static string DateColumn = StringTable.dKI();

            public static string DateColumnAlt = StringTable.dKi();

            public static string NameColumn = StringTable.dKJ();

            public static string NameColumnAlt = StringTable.dKj();

            public static string EmailColumn = StringTable.dKK();

            public static string EmailColumnAlt = StringTable.dKk();

            public static string PhoneColumn = StringTable.dKL();

            public static string ValueColumn = StringTable.dKl();

            public ColumnKeys()
            {
            }
        }
    }
}
