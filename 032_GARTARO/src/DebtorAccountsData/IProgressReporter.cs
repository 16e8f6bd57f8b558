using System;
using System.Threading;

namespace DebtorAccountsData
{
    /// <summary>
    /// A long import that reports progress and errors as text (DepositImporter); the progress
    /// window starts it and shows the messages.
    /// </summary>
    public interface IProgressReporter
    {
        event Action<string> ProgressMessage;
        event Action<string> ProgressErrorMessage;
        void Start(CancellationTokenSource cancellationTokenSource = null);
    }
}
