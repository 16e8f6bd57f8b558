/*
 * An application exception for one XML schema failure. It keeps the XmlSchemaException both as the
 * inner exception and as a property, plus a location text supplied by the caller.
 */
using System;
using System.Xml.Schema;

namespace App.CreditorDemands
{
    public class SchemaValidationError : ApplicationException
    {
        public XmlSchemaException SchemaException { get; private set; }

        public string Location { get; private set; }

        public SchemaValidationError(string message, string location, XmlSchemaException schemaException)
            : base(message, schemaException)
        {
            SchemaException = schemaException;
            Location = location;
        }
    }
}
