/*
 * Owns a single Server1C instance and controls its lifetime. OpenApp1C creates and initializes it,
 * and CloseApp1C releases it. Dispose releases it too, at most once. m_ObjectLock guards the open
 * flag and both transitions, so a second Open without a Close throws, and so does a Close when
 * nothing is open. InitializeApp1CException reports a failure to create or initialize the
 * instance.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop
{
    /// <summary>
    /// Инкапсулирует объект "Server1C".
    /// </summary>
    public sealed partial class App1CProvider : IDisposable
    {
        private Server1C m_Server1C;
        private bool m_IsOpen;

        private const string ExcenptionOpenStr = "1C уже открыто.";
        private const string ExcenptionInitInstanceStr = "Не удалось инициализировать объект 1С.Предприятие";
        private const string ExcenptionCloseStr = "1C уже закрыто.";

        /// <summary>
        /// Set by the first disposing call; Dispose then passes its negation, so later calls do
        /// nothing.
        /// </summary>
        private bool m_Dispose = false;
        // A new trivial type used for synchronization 
        private object m_ObjectLock;

        public App1CProvider()
        {
            m_ObjectLock = new Object();
        }

        /// <summary>
        /// Открывает приложение 1С. предприятие.
        /// </summary>
        public void OpenApp1C()
        {
            lock (m_ObjectLock)
            {
                // A second open is refused instead of replacing the current instance.
                if (m_IsOpen)
                    throw new ApplicationException(ExcenptionOpenStr);

                try
                {
                    m_Server1C = new Server1C();
                }
                catch (Exception oExc)
                {

                    // The constructor exception is kept as the inner exception.
                    throw new InitializeApp1CException(ExcenptionInitInstanceStr, oExc);
                }

                // If Initialize reports failure, the instance is disposed and the field is cleared
                // before the exception, so the provider stays closed and Server1C returns null.
                if (!m_Server1C.Initialize(false, false))
                {
                    m_Server1C.Dispose();
                    m_Server1C = null;

                    throw new InitializeApp1CException(ExcenptionInitInstanceStr);
                }

                // Set last, so that IsOpen turns true only after creation and initialization have
                // both succeeded.
                m_IsOpen = true;
            }
        }

        /// <summary>
        /// Закрывает соединение 1с.предприятия.
        /// </summary>
        public void CloseApp1C()
        {
            lock (m_ObjectLock)
            {
                if (!m_IsOpen)
                    throw new ApplicationException(ExcenptionCloseStr);

                CloseServer1C();

                m_IsOpen = false;
            }
        }

        /// <summary>
        /// 1C.
        /// </summary>
        public IServer1C Server1C
        {
            // Read without the lock; it is null before OpenApp1C and after a failed open.
            get
            {
                return m_Server1C;
            }
        }

        /// <summary>
        /// Открыто ли 1С предприятие.
        /// </summary>
        public bool IsOpen
        {
            get
            {
                lock (m_ObjectLock)
                {
                    return m_IsOpen;
                }
            }
        }

        private void Dispose(bool disposing)
        {

            lock (m_ObjectLock)
            {
                // Work happens only when disposing is true. Callers pass !m_Dispose, so only the
                // first call reaches CloseServer1C.
                if (disposing)
                {
                    CloseServer1C();

                    m_Dispose = true;
                }
            }
        }

        // The Dispose() method is the main implementation of the
        // IDisposable interface.
        public void Dispose()
        {
            Dispose(!m_Dispose);
        }


        /// <summary>
        /// The explicit interface member goes through the same guarded path as the public Dispose.
        /// </summary>
        void IDisposable.Dispose()
        {
            Dispose(!m_Dispose);
        }
    }

    /// <summary>
    /// Исключение, генерируемое в случае невозможности инициализации объекта "1С.Предприятие".
    /// </summary>
    public class InitializeApp1CException : System.ApplicationException
    {
        public InitializeApp1CException()
            : base()
        {

        }

        public InitializeApp1CException(string message)
            : base(message)
        {

        }

        public InitializeApp1CException(string message, System.Exception innerException)
            : base(message, innerException)
        {

        }

        /// <summary>
        /// Serialization constructor that passes the stored data on to ApplicationException.
        /// </summary>
        public InitializeApp1CException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {

        }
    }
}
