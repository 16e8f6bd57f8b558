namespace GALRIRIX.Interop
{
    public sealed partial class App1CProvider
    {
        /// <summary>
        /// Disposes the open server (which releases 1C) and clears the field; CloseApp1C and
        /// Dispose call it under the lock.
        /// </summary>
        private void ReleaseServer()
        {
            if (m_Server == null)
                return;
            m_Server.Dispose();
            m_Server = null;
        }
    }
}
