using OBVEVO.DataExchange.Exceptions;
using System;
using System.Collections.Generic;

namespace OBVEVO.DataExchange.Exceptions
{
    using System.Diagnostics;

    /// <summary>
    /// Provides detailed information about all validation errors in xml document
    /// </summary>
    public class XmlValidationResultException : ApplicationException
    {
        /// <summary>
        /// Collection of errors
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IEnumerable<XmlValidateException> errors;

        /// <summary>
        /// Sets or retrieves errors collection
        /// </summary>
        public IEnumerable<XmlValidateException> Errors { get => this.errors; set => this.errors = value; }
        /// <summary>
        /// Initialize new instance of XmlValidationResultException
        /// </summary>
        /// <param name="text">Message</param>
        /// <param name="xmlValidationErrors">Errors </param>
        public XmlValidationResultException(string text, IEnumerable<XmlValidateException> xmlValidationErrors)
            : base(text)
        {
            // The collection is stored by reference and not enumerated here, so a lazy sequence is
            // evaluated each time Errors is read; null is accepted.
            Errors = xmlValidationErrors;
        }
    }
}
