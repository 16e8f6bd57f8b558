/*
 * Exception type that carries only a message text.
 */
using System;

namespace Interop.Elrolor.Controller.MessageActions
{
    public class ElrolorFormClosedException : Exception
    {
        public ElrolorFormClosedException(string message) : base(message) { }
    }
}
