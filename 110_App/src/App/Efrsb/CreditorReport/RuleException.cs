/*
 * A plain exception type that carries only a message.
 */
using System;

namespace App.Efrsb.CreditorReport
{
    public class RuleException : Exception
    {
        public RuleException(string message) : base(message) { }
    }
}
