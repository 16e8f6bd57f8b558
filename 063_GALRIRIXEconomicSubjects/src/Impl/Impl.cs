/*
 * Holds Who, a settable pair of an error flag and a type string that start as false and null, and
 * ExternalServiceException, an Exception subtype offering only the default and message
 * constructors.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Impl
{
     public class Who : IWho
     {

         bool error;
        public bool Error
        {
            get
            {
                return error;
            }
            set
            {
                error = value;
            }
        }
        string type;
        public string Type
        {
            get
            {
                return type;
            }
            set
            {
                type = value;
            }
        }
        public Who()
        {
        }
    }


    public class ExternalServiceException : Exception
    {
        public ExternalServiceException() : base() { }
        public ExternalServiceException(string message) : base(message) { }
    }
}
