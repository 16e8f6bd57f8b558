/*
 * A response holding an OK flag, a message, and file contents as byte arrays keyed by date.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Mail.RPSS
{
    public class ResultDocsResponse
    {
        public bool IsOK { get; set; }
        public string Message { get; set; }
        public IDictionary<DateTime, byte[]> FilesByDate { get; set; }
    }
}
