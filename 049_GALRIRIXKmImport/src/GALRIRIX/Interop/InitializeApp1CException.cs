/*
 * Raised by App1CProvider.OpenApp1C when the 1C server object cannot be created or initialized.
 */
using System;

namespace GALRIRIX.Interop
{
    public class InitializeApp1CException:ApplicationException
    {
        public InitializeApp1CException():base(){}
        public InitializeApp1CException(string message):base(message){}
        public InitializeApp1CException(string message, Exception innerException)
            : base(message, innerException) { }
        /// <summary>
        /// Serialization constructor for rebuilding the exception from SerializationInfo.
        /// </summary>
        public InitializeApp1CException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
    } // End of class InitializeApp1CException
}
