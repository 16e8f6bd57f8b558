/*
 * Serializable result holding a success flag and a message text.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class AccountPublicationResult
    {
        public bool ok
        {
            get;
            set;
        }
        public string message
        {
            get;
            set;
        }
    }
}
