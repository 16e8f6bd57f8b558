/*
 * Carries a single exception to event handlers through the Error property.
 */
using System;

namespace App.CreditorDemands
{
    public class ExceptionEventArgs : EventArgs
    {
        public Exception Error { get; set; }

        public ExceptionEventArgs(Exception error)
        {
            Error = error;
        }
    }
}
