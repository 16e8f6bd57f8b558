/*
 * Pairs a bank statement row with an OpenNextWindow flag. Both are fixed at construction because
 * the setters are private, so a request can't change after it is passed on.
 */
using App.Contacts;

namespace App.Reporting.Meetings
{
    class NavigationRequest
    {
        /// <summary>
        /// This is the backing field for the Operation property.
        /// </summary>
        private BankStatementRow window;

        private bool openNextWindow;

        public BankStatementRow Operation
        {
            get
            {
                return window;
            }
            private set
            {
                window = value;
            }
        }
        public bool OpenNextWindow
        {
            get
            {
                return openNextWindow;
            }
            private set
            {
                openNextWindow = value;
            }
        }

        public NavigationRequest(BankStatementRow operation,bool openNextWindow)
        {
            Operation = operation;
            OpenNextWindow = openNextWindow;
        }
    }
}
