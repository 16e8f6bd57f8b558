using System;

namespace AMAOfficeAddinInstaller
{
    /// <summary>
    /// MS Word не закрыт во время установки или удаления надстройки
    /// </summary>
    class MSWordOpenedException : Exception
    {
        /// <summary>
        /// Kept apart from other failures so the program returns exit code 1 for it.
        /// </summary>
        public MSWordOpenedException(string message): base(message)
        {
            
        }
    }
}
