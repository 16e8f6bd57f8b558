using System;
using System.Xml.Schema;

namespace OBVEVO.DataExchange.Exceptions
{
    using System.Diagnostics;

    /// <summary>
    /// Provides detailed information about validation error
    /// </summary>
    public class XmlValidateException : ApplicationException
    {
        /// <summary>
        /// The validation exception 
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private XmlSchemaException validationException;

        /// <summary>
        /// Name of element that provoke exception
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string elementName;
        /// <summary>
        /// Sets or retrieves detailed information about validation error
        /// </summary>
        public XmlSchemaException ValidationException { get => this.validationException; private set => this.validationException = value; }
        /// <summary>
        /// Sets or retrieves Name of element that provoke exception
        /// </summary>
        public string ElementName { get => this.elementName; private set => this.elementName = value; }
        /// <summary>
        /// Initializes new instance of XmlValidateException class
        /// </summary>
        /// <param name="message">Text of validation error</param>
        /// <param name="elementName">Name of element that provoke exception</param>
        /// <param name="validateException">Detailed information about validation error</param>
        public XmlValidateException(string message, string elementName, XmlSchemaException validateException) :
            base(message, validateException)
        {
            // The same schema exception is also passed to the base as InnerException, so both
            // paths reach it.
            ValidationException = validateException;
            // Element name is stored as given and may be null; the setter is private, so it is
            // fixed after construction.
            ElementName = elementName;
        }
    }
}
