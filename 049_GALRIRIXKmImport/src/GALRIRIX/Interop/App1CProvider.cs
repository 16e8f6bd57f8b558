/*
 * Owns a single Server1C connection to 1C and guards opening, closing and disposal with one lock.
 * OpenApp1C creates and initializes the server and marks the provider open; CloseApp1C releases it
 * and marks it closed; each throws if called in the wrong state.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;


namespace GALRIRIX.Interop
{
    public sealed partial class App1CProvider : IDisposable
    {
        private Server1C m_Server;
		/// <summary>
		/// True while open: set after a successful OpenApp1C, cleared by CloseApp1C.
		/// </summary>
		private bool __dispose;
		private const string __OpenAlready = "1C уже открыто.";
		private const string __InitializeV82Error = "Не удалось инициализировать объект 1С.Предприятие";
        private bool disposed = false;
        private object lockObject;

        public App1CProvider() {

            lockObject = new object();

        } // App1C

        private const string __CloseAlready = "1C уже закрыто.";

        //Открыть
        public void OpenApp1C()
        {

            lock (lockObject)
            {

                if (__dispose)
                    throw new ApplicationException(__OpenAlready);

                // Construction failures are wrapped in InitializeApp1CException with the original
                // as inner exception.
                try { m_Server = new Server1C(); } 
                catch (Exception ex)
                {

                    throw new InitializeApp1CException(__InitializeV82Error, ex);

                }

                if (!m_Server.Initialize(false, false))
                {

                    // A server that fails Initialize is disposed and dropped, leaving the provider
                    // closed.
                    m_Server.Dispose();
                    m_Server = null;
                    throw new InitializeApp1CException(__InitializeV82Error);

                } // if

                __dispose = true;

            } // lock

        }

        //Закрыть
        public void CloseApp1C()
        {

            lock (lockObject)
            {

                if (!__dispose)
                    throw new ApplicationException(__CloseAlready);

                this.ReleaseServer();

                __dispose = false;

            }

        } // Close

        public IServer1C Server1C {

            // Read without the lock; null before the first successful open.
            get { return m_Server; }
        
        } // Server1C

        public bool IsOpen
        { 
        
            get {

                lock (lockObject) {
                
                    return __dispose;
                    
                } // lock            
            
            }
        
        } // IsOpen

        private void Dispose(bool disposing)
        {

            lock (lockObject) {

                if (disposing) {

                    ReleaseServer();
                    disposed = true;

                } // if

            } // lock

        } // Dispose

        public void Dispose() {

            // Passes true only on the first call, so later calls do nothing.
            Dispose(!disposed);

        } // Dispose

        /// <summary>
        /// The explicit interface implementation forwards to the public Dispose.
        /// </summary>
        void IDisposable.Dispose()
        {

            this.Dispose();
            
        } // Dispose

    } // class App1CProvider
}
