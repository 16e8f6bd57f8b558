using System;

namespace AMAOfficeAddinInstaller
{
    /// <summary>
    /// Надстройка LORDATEC для Word уже удалена
    /// </summary>
    class AddinAlreadyUninstalledException : Exception
    {
        /// <summary>
        /// Lets /update treat an add-in that is already removed as a step it can proceed past.
        /// </summary>
        public AddinAlreadyUninstalledException(string message): base(message)
        {
            
        }
    }
}
